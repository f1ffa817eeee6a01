' Holds one text data row as an ArrayList of KsTlvBinUCStr items, each tagged with its column
' number, and converts it to and from a tag-length-type record tagged 0x31000. The Add overloads
' turn away items that cannot be cast and number new strings by position, and GetValueByNr looks a
' value up by that number. ToTlv appends the items' own TLV bytes after a 9-byte header, and
' FromTlv rebuilds items from such a record. The clone helpers use BinaryFormatter, and Deserial
' relies on the binder of the binary row class.
Option Explicit On
Option Strict Off

Imports System.IO

Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary

Imports Weltenor.Common.DataAcc.TlvHandling


Namespace DataExchange
    ''' <summary>
    ''' Daten sind perinalisiert und enthalten pro Spalte den benötigten String.
    ''' </summary>
    ''' <history>
    '''  2010-02-06: von QuavitoHistoDataRowBinary geklont und für Stringdaten angepaßt
    ''' </history>
    ''' 
    <Serializable(), _
     QuavitoHandleTlv(&H31000, KsTlvBinDataTypes.RecordConstSimple), _
     QuavitoDataTransferObjectAttribute("0.9.0"), _
     QuavitoCodeInfo("Jan Beispiel", "2010-02-06", "0.1.0", LastChangeDesc:="")> _
    Public Class QuavitoHistoDataRowText
        Inherits ArrayList

        ''' <summary>
        ''' Has to equal the tag in the QuavitoHandleTlv attribute and the 0x31000 case that
        ''' QuavitoHistoDataResult.FromTlv dispatches on; compared on its low 24 bits.
        ''' </summary>
        Const cTAGID As Integer = &H31000

        ''' <summary>
        ''' Taken only by MyClone and MyCloneStrB64; the list operations do not lock.
        ''' </summary>
        Private Dim _thrdObj As New Object

#Region "constructor"
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Fills the row with Elements empty strings through Add(String), so they get tags 0 to
        ''' Elements-1; zero gives an empty row.
        ''' </summary>
        Public Sub New(ByVal Elements As Integer)
            MyBase.New(Elements)
            For ii As Integer = 1 To Elements
                Add("")
            Next
        End Sub
#End Region
#Region "add ohne TlvUpdate"
        ''' <summary>
        ''' Items added through this override must cast to KsTlvBinUCStr; a failed CType is caught
        ''' and returns -1, and nothing is added.
        ''' </summary>
        Public Overrides Function Add(ByVal value As Object) As Integer
            Dim Buff As KsTlvBinUCStr = Nothing
            Try
                Buff = CType(value, KsTlvBinUCStr)
                Return MyBase.Add(value)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' The item keeps the TagId it already carries, so its list index and its tag can differ;
        ''' GetValueByNr allows for this.
        ''' </summary>
        Public Overloads Function Add(ByVal Value As KsTlvBinUCStr) As Integer
            Try
                Return MyBase.Add(Value)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        Public Overloads Function Add(ByVal Data As String) As Integer
            Try
                ' The tag is the current Count, which is the index the item is about to take: with
                ' three items, Add("x") gives tag 3 at index 3. Joining with String.Empty turns a
                ' Nothing argument into an empty string.
                Dim Buffer As New KsTlvBinUCStr(Me.Count, String.Empty & Data)
                Return Add(Buffer)
            Catch ex As Exception
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' If the number is a valid index and the item there carries that tag, that item is used;
        ''' otherwise the list is scanned for the first item with that tag, which also covers tags
        ''' beyond Count. With tags 0, 2, 5: 2 meets tag 5 at index 2 and the scan finds index 1,
        ''' while 5 is out of range and the scan finds index 2. No match gives String.Empty; an
        ''' exception gives Nothing.
        ''' </summary>
        Public Function GetValueByNr(ByVal OrdnialNr As Integer) As String
            Try
                Dim Buffer As KsTlvBinUCStr = Nothing
                If (OrdnialNr > -1) And (OrdnialNr < Me.Count) Then
                    Buffer = CType((Me(OrdnialNr)), KsTlvBinUCStr)
                    If Buffer.TagId <> OrdnialNr Then
                        Buffer = Nothing
                        For ii As Integer = 0 To Me.Count - 1
                            If CType(Me(ii), KsTlvBinBase).TagId = OrdnialNr Then
                                Buffer = CType((Me(ii)), KsTlvBinUCStr)
                                Exit For
                            End If
                        Next
                    End If
                Else
                    Buffer = Nothing
                    For ii As Integer = 0 To Me.Count - 1
                        If CType(Me(ii), KsTlvBinBase).TagId = OrdnialNr Then
                            Buffer = CType((Me(ii)), KsTlvBinUCStr)
                            Exit For
                        End If
                    Next
                End If
                If Buffer Is Nothing Then
                    Return String.Empty
                Else
                    Return Buffer.value
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
#End Region

#Region "ToTlv"
        ''' <summary>
        ''' Uses the same 9-byte header layout as QuavitoHistoDataResult.ToTlv, followed by each
        ''' item's GetTlvBytes. The length patched in at offset 4 counts only the item bytes, so an
        ''' empty row gives 9 bytes with length 0. Any exception returns Nothing.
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

                ' The typed loop variable casts every element, so one that is not a KsTlvBinUCStr
                ' throws and the whole method returns Nothing.
                For Each EleI As KsTlvBinUCStr In Me
                    Buffer = Nothing
                    Buffer = EleI.GetTlvBytes
                    TotLen += CType(Buffer.Length, UInteger)
                    ms.Write(Buffer, 0, Buffer.Length)
                Next

                'TotLength
                ms.Position = 4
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

#Region "FromTLv"
        ''' <summary>
        ''' Reads the header as QuavitoHistoDataResult.FromTlv does: the low 24 bits of the tag must
        ''' equal cTAGID, the type byte is skipped, and the stated payload is read from offset 9.
        ''' Items are appended after any the list already holds, and items added before an exception
        ''' stay even though False is returned.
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

                FacHisDataResult = New KsTlvBinNativeTypeFactory(BufData)
                ColRes = FacHisDataResult.AnalyseData(bRes)
                If bRes = False Then Throw New Weltenor.Common.DataAcc.TlvHandling.QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")
                Dim TlvInfo As KsTlvBinInfoEx
                Dim tmpT As KsTlvBinDataTypes

                For Each EleI As KsTlvBinInfoEx In ColRes
                    TlvInfo = EleI
                    tmpT = TlvInfo.TypeIDenm
                    ' Only sub-records of type ucStr32sInfoEx become items. Each is built from the
                    ' whole payload and its position info, and it goes through Add(KsTlvBinUCStr),
                    ' so the column tag stored in the data is kept rather than renumbered.
                    If tmpT = KsTlvBinDataTypes.ucStr32sInfoEx Then
                        Add(New KsTlvBinUCStr(BufData, TlvInfo))
                    End If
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
        ''' Deep copy made by a BinaryFormatter round trip while holding _thrdObj; returns Nothing
        ''' on failure.
        ''' </summary>
        Public Function MyClone() As QuavitoHistoDataRowText
            Dim Buffer As QuavitoHistoDataRowText
            SyncLock _thrdObj
                Try
                    Dim bform As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim strmBuf As New MemoryStream
                    bform.Serialize(strmBuf, Me)
                    strmBuf.Position = 0
                    Buffer = CType((bform.Deserialize(strmBuf)), QuavitoHistoDataRowText)
                Catch ex As Exception
                    Buffer = Nothing
                End Try
            End SyncLock

            Return Buffer
        End Function

        ''' <summary>
        ''' Base64 form of the serialised row, or String.Empty on failure; Deserial(String) reads it
        ''' back.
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
        ''' Decodes the Base64 into a MemoryStream and leaves the rest to Deserial(MemoryStream);
        ''' invalid Base64 returns Nothing.
        ''' </summary>
        Public Shared Function Deserial(ByVal DataB64 As String) As QuavitoHistoDataRowText
            Try
                Return QuavitoHistoDataRowText.Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        Public Shared Function Deserial(ByVal Data() As Byte) As QuavitoHistoDataRowText
            Try
                Return QuavitoHistoDataRowText.Deserial(New MemoryStream(Data))
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Rewinds to the start and deserialises with the binary row class's HistoDataRowBinder, so
        ''' only the types that binder resolves can be created; returns Nothing on failure.
        ''' </summary>
        Public Shared Function Deserial(ByVal MS As MemoryStream) As QuavitoHistoDataRowText
            Try
                Dim bform As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                bform.Binder = New TmxHistoDataRowBinary.HistoDataRowBinder()
                MS.Position = 0
                Return CType((bform.Deserialize(MS)), QuavitoHistoDataRowText)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
#End Region

    End Class

End Namespace
