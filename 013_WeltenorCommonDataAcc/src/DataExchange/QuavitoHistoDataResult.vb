' Packs a result made of field definitions plus binary and text data rows into a tag-length-type
' binary record, and rebuilds it from one. ToTlv writes a 9-byte header, then the field
' definitions' own TLV bytes, then each row's TLV bytes. FromTlv checks that header, lets
' KsTlvBinNativeTypeFactory split the payload into sub-records, and routes each sub-record by its
' tag to the field definitions or to a new row object. Deep copies and Base64 strings are made
' with BinaryFormatter, and the shared Deserial overloads limit the types read back through a
' nested SerializationBinder.
Option Explicit On
Option Strict Off

Imports System.IO

Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.DAP.DapBinary

Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Interfaces


Namespace DataExchange

    <Serializable()> _
    <QuavitoDataTransferObjectAttribute("0.9.0")> _
    <QuavitoCodeInfo("Jan Beispiel", "2010-09-06", "0.2.0", LastChangeDesc:="")> _
    <QuavitoHandleTlv(&H31100, KsTlvBinDataTypes.RecordConstSimple)> _
Public Class QuavitoHistoDataResult
#Region "Members"

        ''' <summary>
        ''' Record tag that ToTlv writes and FromTlv requires, and the same value as in the
        ''' QuavitoHandleTlv attribute. FromTlv compares it with only the low 24 bits of the stored
        ''' tag, so it has to fit in 24 bits.
        ''' </summary>
        Const cTAGID As Integer = &H31100

        ''' <summary>
        ''' Taken only by MyClone and MyCloneStrB64, so it keeps clone calls on the same instance
        ''' from overlapping but does not guard changes made through FieldDefs or RowCollection.
        ''' </summary>
        Private Dim _thrdObj As New Object
        Private Dim _FieldDefs As New QuavitoHistoFieldDefDictionary
        ''' <summary>
        ''' Expected to hold QuavitoHistoDataRowBinary and QuavitoHistoDataRowText objects; ToTlv
        ''' skips any other object placed here.
        ''' </summary>
        Private Dim _RowCollect As New Collection

#End Region

#Region "construtor"
        Public Sub New()
            MyBase.New()
        End Sub

#End Region

#Region "Properties"
        Public ReadOnly Property FieldDefs() As QuavitoHistoFieldDefDictionary
            Get
                Return _FieldDefs
            End Get
        End Property

        ''' <summary>
        ''' Returns the live collection rather than a copy. FromTlv appends to it without clearing,
        ''' so decoding into a used instance adds to the rows it already has.
        ''' </summary>
        Public ReadOnly Property RowCollection() As Collection
            Get
                Return _RowCollect
            End Get
        End Property


#End Region

#Region "Methods"

#Region "ToTlv"
        ''' <summary>
        ''' Writes a 4-byte tag, a 4-byte payload length and 1 type byte, then the payload. The
        ''' length is written as 0 first and patched once all parts are known, and it excludes the 9
        ''' header bytes: field definitions of 20 bytes plus rows of 30 and 40 bytes give TotLen 90
        ''' in a 99-byte array. BitConverter writes in the machine's byte order. Any exception
        ''' returns Nothing.
        ''' </summary>
        <QuavitoInternalToTlv()> _
        Public Function ToTlv() As Byte()
            Dim retval() As Byte
            Dim ms As MemoryStream = Nothing
            Dim TotLen As UInteger

            Try
                ms = New MemoryStream
                TotLen = 0

                'add name
                ms.Write(BitConverter.GetBytes(cTAGID), 0, 4)
                'TotLen
                ms.Write(BitConverter.GetBytes(TotLen), 0, 4)
                'add type
                ms.WriteByte(KsTlvBinDataTypes.RecordConstSimple)

                'add values
                Dim Buffer() As Byte = Nothing
                Dim TempMem As Object
                'Feldbeschreibung
                Buffer = _FieldDefs.ToTlv
                TotLen += CType(Buffer.Length, UInteger)
                ms.Write(Buffer, 0, Buffer.Length)

                ' Select Case True runs the first TypeOf test that matches; an object of any other
                ' type leaves Buffer as Nothing and adds neither bytes nor length.
                For Each TempMem In _RowCollect
                    Buffer = Nothing
                    Select Case True
                        Case TypeOf TempMem Is QuavitoHistoDataRowBinary
                            Buffer = CType(TempMem, QuavitoHistoDataRowBinary).ToTlv
                        Case TypeOf TempMem Is QuavitoHistoDataRowText
                            Buffer = CType(TempMem, QuavitoHistoDataRowText).ToTlv
                    End Select
                    If Buffer IsNot Nothing Then
                        TotLen += CType(Buffer.Length, UInteger)
                        ms.Write(Buffer, 0, Buffer.Length)
                    End If
                Next

                'TotLength
                ms.Position = 4
                ' Offset 4 is just past the tag, where the placeholder length was written.
                ms.Write(BitConverter.GetBytes(TotLen), 0, 4)

                ms.Flush()
                ms.Position = 0
                retval = ms.ToArray

            Catch ex As Exception
                retval = Nothing

            Finally
                If ms IsNot Nothing Then
                    ms.Close()
                    ms.Dispose()
                End If
            End Try

            Return retval
        End Function
#End Region

#Region "FromTlv"
        ''' <summary>
        ''' Expects the layout that ToTlv writes. The type byte at offset 8 is skipped without being
        ''' checked, and the stated payload length is read from offset 9; too short an array raises
        ''' EndOfStreamException. Returns False on any exception, but field definitions and rows
        ''' decoded before the failure stay in place.
        ''' </summary>
        <QuavitoInternalFromTlv()> _
        Public Function FromTlv(ByVal Data() As Byte) As Boolean
            Dim retval As Boolean
            Dim ms As MemoryStream = Nothing
            Dim TlvTyp As Integer
            Dim TlvTypLen As UInteger
            Dim BufData() As Byte

            Try
                ms = New MemoryStream(Data)

                BufData = New Byte(3) {}
                ms.Read(BufData, 0, 4)
                TlvTyp = BitConverter.ToInt32(BufData, 0)
                ' Only the low 24 bits count, so a stored value of 0xAB031100 still matches
                ' 0x31100.
                TlvTyp = TlvTyp And &HFFFFFF
                'Prüfen ob es der ID entspricht
                If TlvTyp <> cTAGID Then
                    'Fehler
                    Throw New Weltenor.Common.DataAcc.TlvHandling.QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TlvTyp, cTAGID)
                End If
                If ms.Read(BufData, 0, 4) < 4 Then Throw New EndOfStreamException()
                TlvTypLen = BitConverter.ToUInt32(BufData, 0)
                If TlvTypLen > 0 Then
                    'Daten holen
                    ReDim BufData(CInt(TlvTypLen) - 1)
                    ms.Position = 9
                    If ms.Read(BufData, 0, BufData.Length) < BufData.Length Then Throw New EndOfStreamException()
                End If
                Dim bRes As Boolean = False
                Dim FacHisDataResult As KsTlvBinNativeTypeFactory
                Dim ColRes As KsGenericCollection(Of KsTlvBinInfoEx)

                ' Each KsTlvBinInfoEx that comes back gives a sub-record's tag, its start and its
                ' total length within BufData; bRes is False when the structure could not be
                ' analysed.
                FacHisDataResult = New KsTlvBinNativeTypeFactory(BufData)
                ColRes = FacHisDataResult.AnalyseData(bRes)
                If bRes = False Then Throw New Weltenor.Common.DataAcc.TlvHandling.QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "QuavitoHistDataResult.FromTLV")

                Dim TlvInfo As KsTlvBinInfoEx
                Dim BD() As Byte = Nothing
                'einzelne Arrays durch Typ-Einteilung
                Dim HdRowBin As QuavitoHistoDataRowBinary
                Dim HdRowTxt As QuavitoHistoDataRowText

                For Each EleI As KsTlvBinInfoEx In ColRes
                    TlvInfo = EleI
                    ' Each sub-record is copied into its own array starting at its header, because
                    ' the FromTlv methods called next read a tag from offset 0.
                    ReDim BD(CInt(TlvInfo.TotLength) - 1)
                    Array.ConstrainedCopy(BufData, TlvInfo.Start, BD, 0, TlvInfo.TotLength)

                    ' 0x30E00 goes to the field definitions, 0x30F00 to a binary row and 0x31000
                    ' (the text row's tag) to a text row; other tags are ignored. A row whose
                    ' FromTlv returns False is dropped without failing the whole result.
                    Select Case TlvInfo.TagID
                        Case &H30E00
                            'Feldbeschreibung
                            _FieldDefs.FromTlv(BD)

                        Case &H30F00
                            HdRowBin = New QuavitoHistoDataRowBinary
                            If (HdRowBin.FromTlv(BD) = True) Then
                                _RowCollect.Add(HdRowBin)
                            End If

                        Case &H31000
                            HdRowTxt = New QuavitoHistoDataRowText
                            If (HdRowTxt.FromTlv(BD) = True) Then
                                _RowCollect.Add(HdRowTxt)
                            End If

                        Case Else
                    End Select
                Next

                retval = True

            Catch ex As Exception
                retval = False

            Finally
                If ms IsNot Nothing Then
                    ms.Close()
                    ms.Dispose()
                End If
            End Try
            Return retval
        End Function
#End Region

#Region "Clone/Serial"
        ''' <summary>
        ''' Deep copy made by serialising this instance and reading it straight back, which needs
        ''' every field and row to be serialisable. Returns Nothing on failure; no binder is set
        ''' here.
        ''' </summary>
        Public Function MyClone() As QuavitoHistoDataResult
            Dim Buffer As QuavitoHistoDataResult
            SyncLock _thrdObj
                Try
                    Dim bform As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim strmBuf As New MemoryStream
                    bform.Serialize(strmBuf, Me)
                    strmBuf.Position = 0
                    Buffer = CType((bform.Deserialize(strmBuf)), QuavitoHistoDataResult)
                Catch ex As Exception
                    Buffer = Nothing
                End Try
            End SyncLock
            Return Buffer
        End Function

        ''' <summary>
        ''' Same serialisation as MyClone, but returns the bytes as Base64, or String.Empty on
        ''' failure; Deserial(String) reverses it.
        ''' </summary>
        Public Function MyCloneStrB64() As String
            Dim retval As String
            SyncLock _thrdObj
                Try
                    Dim bform As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim strmBuf As New MemoryStream
                    Dim Barr() As Byte
                    bform.Serialize(strmBuf, Me)
                    strmBuf.Position = 0
                    Barr = strmBuf.ToArray
                    retval = Convert.ToBase64String(Barr)
                Catch ex As Exception
                    retval = String.Empty
                End Try
            End SyncLock
            Return retval
        End Function

        ''' <summary>
        ''' The string and byte overloads both lead into Deserial(MemoryStream); any failure,
        ''' including invalid Base64, returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoHistoDataResult
            Try
                Return QuavitoHistoDataResult.Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoHistoDataResult
            Try
                Return QuavitoHistoDataResult.Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Rewinds to position 0 so the whole stream is read wherever the caller left it, and
        ''' installs HistoDataResultBinder.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoHistoDataResult
            Try
                Dim bform As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bform.Binder = New HistoDataResultBinder
                MS.Position = 0
                Return CType((bform.Deserialize(MS)), QuavitoHistoDataResult)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>Lässt beim Deserialisieren nur die Typen des Ergebnisses zu: die Zeilen-Collection, das Dictionary der
        ''' Feldbeschreibungen und alles, was der HistoDataRowBinder der Datenzeilen zulässt</summary>
        Friend NotInheritable Class HistoDataResultBinder
            Inherits System.Runtime.Serialization.SerializationBinder

            ''' <summary>
            ''' Matches on the full type name alone and ignores assemblyName. The default Integer
            ''' comparer is listed by its runtime type, the concrete name under which a serialised
            ''' comparer appears. Any other name is passed to the row binder, whose answer is
            ''' returned.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                For Each T As Type In New Type() {GetType(Collection), EqualityComparer(Of Integer).Default.GetType(), GetType(KeyValuePair(Of Integer, TmxHistoFieldDef))}
                    If typeName = T.FullName Then Return T
                Next
                Return New TmxHistoDataRowBinary.HistoDataRowBinder().BindToType(assemblyName, typeName)
            End Function
        End Class
#End Region

#End Region

    End Class
End Namespace
