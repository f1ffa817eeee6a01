Imports Xunit
Imports Weltenor.Common.DataAcc.TlvHandling
Imports WelteNor.Server.DataClasses
Imports WelteNor.TControling.TmxKdCtrl.DataTransfObj

Namespace P018_WelteNor

    Public Class TControlingTests

        <Fact>
        Public Sub TimControlItem_ToTlvAndBack_KeepsItsData()
            Dim Item As New TmxTimControlItem(17)
            With Item
                .TimSerNr = "TIM-0815"
                .TimTpID = "KSX"
                .TimTpIdNr = 4711
                .TimFrom = New DateTime(2024, 3, 1, 6, 30, 0)
                .CertLocked = True
                .TransfKey = "Schlüssel"
                .TimProfilNr = 3
            End With

            Dim Ok As Boolean
            Dim Data() As Byte = TmxTlvHandler.ToTlv(Item, Ok)
            Assert.True(Ok)

            Dim Back As Object = New TmxTimControlItem
            Assert.True(TmxTlvHandler.FromTlv(Data, Back))
            With DirectCast(Back, TmxTimControlItem)
                Assert.Equal(17, .fkClientID)
                Assert.Equal("TIM-0815", .TimSerNr)
                Assert.Equal("KSX", .TimTpID)
                Assert.Equal(4711, .TimTpIdNr)
                Assert.Equal(New DateTime(2024, 3, 1, 6, 30, 0), .TimFrom)
                Assert.True(.CertLocked)
                Assert.False(.TimLocked)
                Assert.Equal("Schlüssel", .TransfKey)
                Assert.Equal(3, .TimProfilNr)
                Assert.Equal("KSX/4711", .getKey)
            End With
        End Sub

        ''' <summary>The type of a parameter line is hex ("CryptTest|21|..." is the Ansi text 0x21).</summary>
        <Fact>
        Public Sub CtrlFunction_WrittenAndParsed_KeepsTypedParameters()
            Dim Fct As New TmxSvrCtrlFunction
            Fct.AddParameter(New TmxSvrCtrlParam("TimSerNr", "TIM-Ä1", KS_TLV_Bin_DataTypes.String))
            Fct.AddParameter(New TmxSvrCtrlParam("Count", 42))
            Fct.DataString = "Payload"

            Dim Back As New TmxSvrCtrlFunction(Fct.GetFnctDataString())
            Assert.Equal("Weltenor Cryptotest", Back("CryptTest").ParamValue)
            Assert.Equal(CByte(KS_TLV_Bin_DataTypes.String), Back("TimSerNr").DataType)
            Assert.Equal("TIM-Ä1", Back("TimSerNr").ParamValue)
            Assert.Equal(42, Back("Count").ParamValue)
            Assert.Equal("Payload", Back.DataString)
        End Sub

    End Class

End Namespace
