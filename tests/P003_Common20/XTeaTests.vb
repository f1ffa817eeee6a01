Imports Xunit
Imports ObleZa.Common20.Security.xTEA

Namespace P003_Common20

    Public Class XTeaTests

        Private Shared ReadOnly Plain As Byte() = System.Text.Encoding.UTF8.GetBytes("Schicht 0815 Fz")

        <Fact>
        Public Sub XTea_EncryptDecrypt_RestoresText_WrongKeyDoesNot()
            Dim Data As Byte() = CType(Plain.Clone, Byte())
            Array.Resize(Data, 16)
            Dim Original As Byte() = CType(Data.Clone, Byte())
            Dim Crypt As New KsXTEAcrypt With {.Key = New UInt32() {&H1234567UI, &H89ABCDEFUI, &HFEDCBA98UI, &H7654321UI}}

            Assert.True(Crypt.xTeaCrypt(Data, True))
            Assert.NotEqual(Original, Data)

            Dim Wrong As Byte() = CType(Data.Clone, Byte())
            Dim Other As New KsXTEAcrypt With {.Key = New UInt32() {&H1234567UI, &H89ABCDEFUI, &HFEDCBA98UI, &H7654322UI}}
            Assert.True(Other.xTeaCrypt(Wrong, False))
            Assert.NotEqual(Original, Wrong)

            Assert.True(Crypt.xTeaCrypt(Data, False))
            Assert.Equal(Original, Data)
        End Sub

        <Fact>
        Public Sub XTea_RejectsLengthNotMultipleOfEight()
            Dim Crypt As New KsXTEAcrypt
            Dim Data As Byte() = CType(Plain.Clone, Byte())
            Assert.False(Crypt.xTeaCrypt(Data, True))
            Assert.True(Crypt.HasException)
            Assert.Equal(Plain, Data)
        End Sub

    End Class

End Namespace
