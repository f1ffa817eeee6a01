Imports Xunit
Imports ObleZa.Common20.Transport

Namespace P003_Common20

    Public Class TrnspContainerTests

        <Fact>
        Public Sub Container_EncryptThenDecrypt_RestoresPayload()
            Dim Plain As Byte() = System.Text.Encoding.UTF8.GetBytes("Auftrag 4711 / Fahrer Meier")
            Dim Cont As New KsDataTrnspContainer
            Assert.True(Cont.AddData(Plain, True))

            Assert.True(Cont.Cryption("Schluessel", True))
            Assert.True(Cont.IsCrypted)
            Assert.NotEqual(Plain, Cont.GetDataArray())

            Assert.True(Cont.Cryption("Schluessel", False))
            Assert.False(Cont.IsCrypted)
            Assert.Equal(Plain, Cont.GetDataArray())
        End Sub

    End Class

End Namespace
