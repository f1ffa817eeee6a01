Imports Xunit
Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.Data

Namespace P003_Common20

    Public Class BinDataTests

        Private Shared Function MakeRow(Key As String, Nr As Integer, Name As String) As KsBinDataRow
            Dim Row As New KsBinDataRow With {.RowKey = Key}
            Row.Add(Nr, "Nr")
            Row.Add(Name, "Name")
            Row.Add(New DateTime(2024, 5, 17, 8, 30, 0, DateTimeKind.Utc), "Start")
            Row.Add(12.34D, "Betrag")
            Row.Add(New Byte() {1, 2, 3}, "Daten")
            Row.Add(New String() {"a", "äb"}, "Liste")
            Return Row
        End Function

        <Fact>
        Public Sub RowSet_WrittenAndReadBack_KeepsRowsAndValues()
            Dim RowSet As New KsBinDataRowSet With {.RowSetName = "Fahrer"}
            Assert.True(RowSet.Add(MakeRow("1", 7, "Meier")))
            Assert.True(RowSet.Add(MakeRow("2", 8, "Müller")))
            Dim Bytes As Byte() = RowSet.GetBytes()
            Assert.Equal(RowSet.GetTotalLen + 4, Bytes.Length)

            Dim Back As New KsBinDataRowSet
            Assert.True(Back.FromBytes(Bytes, 0))
            Assert.Equal("Fahrer", Back.RowSetName)
            Assert.Equal(2, Back.Count)
            Dim Row As KsBinDataRow = Back("2")
            Assert.Equal(8, Row("Nr").ValueInt32)
            Assert.Equal("Müller", Row("Name").ValueString)
            Assert.Equal(New DateTime(2024, 5, 17, 8, 30, 0, DateTimeKind.Utc), Row("Start").ValueDate)
            Assert.Equal(DateTimeKind.Utc, Row("Start").ValueDate.Kind)
            Assert.Equal(12.34D, Row("Betrag").ValueDecimal)
            Assert.Equal(New Byte() {1, 2, 3}, Row("Daten").ValueBytes)
            Assert.Equal(New String() {"a", "äb"}, CType(Row("Liste").Value, String()))
        End Sub

        <Fact>
        Public Sub RowSet_RefusesDuplicateKey_AndTruncatedBytes()
            Dim RowSet As New KsBinDataRowSet
            Assert.True(RowSet.Add(MakeRow("1", 7, "Meier")))
            Assert.False(RowSet.Add(MakeRow("1", 9, "Schulz")))
            Dim Bytes As Byte() = RowSet.GetBytes()
            Array.Resize(Bytes, Bytes.Length - 5)
            Assert.False(New KsBinDataRowSet().FromBytes(Bytes, 0))
        End Sub

        <Fact>
        Public Sub RowSet_WithoutRows_ReadsBack()
            Dim RowSet As New KsBinDataRowSet With {.RowSetName = "Leer"}
            Dim Back As New KsBinDataRowSet
            Assert.True(Back.FromBytes(RowSet.GetBytes(), 0))
            Assert.Equal("Leer", Back.RowSetName)
            Assert.Equal(0, Back.Count)
        End Sub

        <Fact>
        Public Sub DataRow_Base64_KeepsUmlautKey()
            Dim Row As New KsDataRow With {.RowKey = "Müller"}
            Assert.True(Row.AddField("Nr", 7))
            Dim Back As New KsDataRow
            Assert.True(Back.FromDataLine(Row.ToDataLine(True, True), True))
            Assert.Equal("Müller", Back.RowKey)
            Assert.Equal("7", Back("Nr").FieldRawData)
        End Sub

        <Fact>
        Public Sub ConnectionCounter_RemovingConnectedNoIdConnection_LowersConnectedCount()
            Dim Counter As New DB.KsDbConnectionCounter
            Counter.Handler.Invoke("", True, False, True)
            Counter.Handler.Invoke("", True, False, False)
            Counter.Handler.Invoke("", False, True, True)
            Assert.Equal(1, Counter.CountDbAcc())
            Assert.Equal(0, Counter.CountDbAccConnected())
        End Sub

    End Class

End Namespace
