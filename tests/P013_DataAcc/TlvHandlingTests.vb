Imports System.IO
Imports Xunit
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.TlvHandling

Namespace P013_DataAcc

    ''' <summary>A field declared with a TLV type that cannot hold its value.</summary>
    <TmxHandleTlv(&H10100, KsTlvBinDataTypes.TlvObject)> _
    Public Class MismatchItem
        <TmxHandleTlv(&H10101, KsTlvBinDataTypes.Int32)> _
        Public Property Kennz As String = "B-TX 123"
    End Class

    Public Class TlvHandlingTests

        Private Shared Function NewItem(ByVal Nr As Integer) As QuavitoSelectionItem
            Dim Item As New QuavitoSelectionItem
            Item.ID = 4000000000UI + CUInt(Nr)
            Item.RowTime = New Date(2010, 1, 2, 3, 4, 5, 678)
            Item.RowComp = "Zentrale"
            Item.RowAction = TmxRowAction.Lock
            Item.TypeID = Nr
            Item.TypeLabel = "Fahrzeug"
            Item.Label = "Wagen " & Nr
            Item.ValueDate = New Date(2011, 12, 31, 23, 59, 58)
            Item.ValueBinary = New Byte() {0, 7, 255}
            Item.IsDeleted = True
            Return Item
        End Function

        Private Shared Sub AssertSameItem(ByVal Expected As QuavitoSelectionItem, ByVal Actual As QuavitoSelectionItem)
            Assert.Equal(Expected.ID, Actual.ID)
            Assert.Equal(Expected.RowTime, Actual.RowTime)
            Assert.Equal(Expected.RowComp, Actual.RowComp)
            Assert.Equal(Expected.RowAction, Actual.RowAction)
            Assert.Equal(Expected.TypeID, Actual.TypeID)
            Assert.Equal(Expected.TypeLabel, Actual.TypeLabel)
            Assert.Equal(Expected.Label, Actual.Label)
            Assert.Equal(Expected.ValueDate, Actual.ValueDate)
            Assert.Equal(Expected.ValueBinary, Actual.ValueBinary)
            Assert.Equal(Expected.IsDeleted, Actual.IsDeleted)
        End Sub

        <Fact>
        Public Sub SelectionCollection_ToTlvAndFromTlv_RestoresItems()
            Dim Col As New TmxSelectionItemCollection("Fahrzeuge", "SEL-7")
            Col.Add(NewItem(1))
            Col.Add(NewItem(2))
            Dim Ok As Boolean
            Dim Data() As Byte = Col.ToTlv(Ok)
            Assert.True(Ok)

            Dim Back As New TmxSelectionItemCollection
            Assert.True(Back.FromTlv(Data))
            Assert.Equal("Fahrzeuge", Back.ContentDesc)
            Assert.Equal(2, Back.Count)
            AssertSameItem(Col(0), Back(0))
            AssertSameItem(Col(1), Back(1))
        End Sub

        <Fact>
        Public Sub FromTlv_RejectsPartOfOtherTypeAndForeignTag()
            Dim Data() As Byte = TmxTlvHandler.ToTlv(NewItem(1))
            ' Give the TypeLabel part (tag 198146, a Unicode string) the Int32 type byte.
            Dim Pos As Integer = 9
            Do While (BitConverter.ToInt32(Data, Pos) And &HFFFFFF) <> 198146
                Pos += 9 + BitConverter.ToInt32(Data, Pos + 4)
            Loop
            Data(Pos + 8) = KsTlvBinDataTypes.Int32
            Dim Target As Object = New QuavitoSelectionItem
            Assert.Throws(Of QuavitoTlvInvalidTypeException)(Function() TmxTlvHandler.FromTlv(Data, Target))

            Dim Foreign() As Byte = TmxTlvHandler.ToTlv(NewItem(1))
            Foreign(0) = 1
            Assert.Throws(Of QuavitoTlvInvalidTagIDException)(Function() TmxTlvHandler.FromTlv(Foreign, Target))
        End Sub

        <Fact>
        Public Sub ToTlv_RejectsFieldWhoseTlvTypeDoesNotFit()
            Dim Ok As Boolean = True
            Assert.Null(TmxTlvHandler.ToTlv(New MismatchItem, Ok))
            Assert.False(Ok)
        End Sub

        <Fact>
        Public Sub TlvFile_WrittenAndRead_KeepsRecordsAndHash()
            Dim Dir As String = Path.Combine(Path.GetTempPath(), "P013_" & Guid.NewGuid().ToString("N"))
            Try
                Using Fh As New TmxTlvFileHandler
                    Fh.FilePathName = Path.Combine(Dir, "Auswahl.tlv")
                    Assert.True(Fh.AddData(NewItem(1), True))
                    Assert.True(Fh.AddData(NewItem(2), True))

                    Dim Ok As Boolean
                    Dim Infos As KsGenericCollection(Of KsTlvBinInfoEx) = Fh.AnalyseFile(Ok)
                    Assert.True(Ok)
                    Assert.Equal(2, Infos.Count)
                    Dim Back As Object = New QuavitoSelectionItem
                    Assert.True(TmxTlvHandler.FromTlv(Fh.ReadTlvData(Infos(1), Ok), Back))
                    AssertSameItem(NewItem(2), DirectCast(Back, QuavitoSelectionItem))

                    Assert.Equal(Fh.ComputeDataHash(False), Fh.GetFileHashB64())
                    Dim All() As Byte = Fh.ReadDataBinary(True, False, Ok)
                    Assert.True(Ok)
                    Assert.Equal(Infos(0).TotLength + Infos(1).TotLength, All.Length)
                End Using
            Finally
                If Directory.Exists(Dir) Then Directory.Delete(Dir, True)
            End Try
        End Sub

        <Fact>
        Public Sub HistoResult_ToTlvAndFromTlv_KeepsRows()
            Dim Row As New TmxHistoDataRowBinary
            Row.Add(New KsTlvBinInt32(1, 42))
            Row.Add(New KsTlvBinUCStr(2, "Schicht"))
            Dim Res As New QuavitoHistoDataResult
            Res.RowCollection.Add(Row)

            Dim Back As New QuavitoHistoDataResult
            Assert.True(Back.FromTlv(Res.ToTlv()))
            Assert.Equal(0, Back.FieldDefs.Count)
            Assert.Equal(1, Back.RowCollection.Count)
            Dim BackRow As TmxHistoDataRowBinary = Assert.IsType(Of TmxHistoDataRowBinary)(Back.RowCollection(1))
            Assert.Equal(42, CInt(BackRow.GetValueByNr(1)))
            Assert.Equal("Schicht", CStr(BackRow.GetValueByNr(2)))
        End Sub

    End Class

End Namespace
