Imports System.IO
Imports Xunit
Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.DAP.TlvBinary.Logging
Imports ObleZa.Common.DAP.DapBinary.Client

Namespace P002_Dap

    Public Class TlvBinaryTests

        <Fact>
        Public Sub Stream_WithEachValueType_ReadsBackEqual()
            Dim stamp As New Date(2024, 5, 6, 7, 8, 9, 120)
            Dim writer As New KsTlvStreamWriter()
            writer.Write(New KsTlvBinString(1, "Grüße"))
            writer.Write(New KsTlvBinInt16(2, -1234S))
            writer.Write(New KsTlvBinInt32(3, -123456))
            writer.Write(New KsTlvBinUInt16(4, 54321US))
            writer.Write(New KsTlvBinDate(5, stamp))
            writer.Write(New KsTlvBinDateTmx(6, stamp))
            writer.Write(New KsTlvBinArray(7, New Byte() {1, 2, 3, 250}))
            writer.Write(New KsTlvNamedBinObjCont(Of String())(8, New String() {"Fahrer", "Schicht"}))

            Dim reader As New KsTlvStreamReader(New MemoryStream(writer.GetBuffer()))
            Assert.True(reader.AnalyseStream())
            Dim infos = reader.TlvInfosOfStream
            Assert.Equal(8, infos.Count)
            Assert.Equal("Grüße", reader.ReadBinString(infos(0)).value)
            Assert.Equal(-1234S, reader.ReadInt16(infos(1)).Value)
            Assert.Equal(-123456, reader.ReadInt32(infos(2)).Value)
            Assert.Equal(54321US, reader.ReadUInt16(infos(3)).value)
            Assert.Equal(stamp, reader.ReadNative(Of Date)(infos(4)).Value)
            Assert.Equal(stamp, reader.ReadTmxDate(infos(5)).Value)
            Assert.Equal(New Byte() {1, 2, 3, 250}, reader.ReadByteArray(infos(6)).Value)
            Assert.Equal(New String() {"Fahrer", "Schicht"}, reader.ReadNamedObj(Of String())(infos(7)).Value)
        End Sub

        <Fact>
        Public Sub TruncatedRecords_AreRejected()
            Dim record As Byte() = New KsTlvBinInt32(3, 42).GetTlvBytes()
            ' a record shorter than the length in its header
            Dim cut(record.Length - 3) As Byte
            Array.Copy(record, cut, cut.Length)
            Assert.False(New KsTlvBinBase().FromTlvBytes(cut))
            ' a container payload whose second header is cut off after 5 bytes
            Dim payload(record.Length + 4) As Byte
            Array.Copy(record, payload, record.Length)
            Dim isOk As Boolean = True
            Dim factory As New KsTlvBinNativeTypeFactory(payload)
            factory.AnalyseData(isOk)
            Assert.False(isOk)
        End Sub

        <Fact>
        Public Sub LogFile_WrittenByLogMashine_IsReadByLogReader()
            Dim logFile As String = Path.Combine(Path.GetTempPath(), "p002_" & Guid.NewGuid().ToString("N") & ".log")
            Try
                Using logger As New LogMashine(logFile, KsLogLevel.Trace, 0)
                    logger.Enqueue(New AppLogEntry(KsLogLevel.Trace, "Schicht beendet", "EndShift"))
                End Using
                Dim reader As New LogReader()
                Assert.True(reader.ReadLogFile(logFile))
                Assert.Equal(1, reader.LogItems.Count)
                Dim entry = Assert.IsType(Of AppLogEntry)(reader.LogItems(0))
                Assert.Equal("Schicht beendet", entry.Message)
                Assert.Equal("EndShift", entry.Function)
            Finally
                File.Delete(logFile)
            End Try
        End Sub
    End Class

    Public Class DapPackageTests

        <Fact>
        Public Sub ClientPackage_BuiltAndDecoded_KeepsUserAndFunction()
            Dim package As New Client.DAPClientPackage
            With package.User
                .ProgID = "IxnoRio"
                .UserID = "Müller"
                .SessionID = "S-17"
                .LanguageID = 49
                .TimeStamp = New Date(2024, 5, 6, 7, 8, 9)
                .ProgVers.Major = 3 : .ProgVers.Minor = 1 : .ProgVers.Build = 7
            End With
            package.Function.fctSessionId = "S-17"
            package.Function.fctName = "GetShifts"
            package.Function.fctData = New Client.DAPfData With {.TargetType = "bin", .BinaryData = New Byte() {0, 9, 255}}

            Dim decoded As New Client.DAPClientPackage
            Assert.True(decoded.FromByteArray(package.ToByteArray()))
            Assert.Equal("IxnoRio", decoded.User.ProgID)
            Assert.Equal("Müller", decoded.User.UserID)
            Assert.Equal("S-17", decoded.User.SessionID)
            Assert.Equal(49L, decoded.User.LanguageID)
            Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), decoded.User.TimeStamp)
            Assert.Equal("3.1.0.7", decoded.User.ProgVers.VersionString())
            Assert.Equal("GetShifts", decoded.Function.fctName)
            Assert.Equal("bin", decoded.Function.fctData.TargetType)
            Assert.Equal(New Byte() {0, 9, 255}, decoded.Function.fctData.BinaryData)
        End Sub

        <Fact>
        Public Sub ClientPackage_WithAlteredBody_IsRejected()
            Dim package As New Client.DAPClientPackage
            package.User.SessionID = "S-17"
            Dim text As String = package.ToAsciiString().Replace("S-17", "S-18")
            Assert.Throws(Of GeneralExceptions.DAPPackageStructureException)(Function() New Client.DAPClientPackage().FromAsciiString(text))
        End Sub

        <Fact>
        Public Sub BinaryFunctionCall_BuiltAndDecoded_KeepsParamsAndData()
            Dim byName As New fParameter("Name", "System.String")
            byName.SetTypeSaveValue(Of String)("Hallo")
            Dim byTag As New fParameter(77, "System.Int32")
            byTag.SetTypeSaveValue(Of Integer)(42)
            Dim params As New KsGenericCollection(Of fParameter)
            params.Add(byName) : params.Add(byTag)
            Dim payload As New fData("bin", New Byte() {9, 8, 7}, 3, 0, 2)
            Dim call1 As New cFunction("SESS", 1, "GetList", params, payload.GetTlvBytes())

            Dim decoded As New cFunction(call1.GetTlvBytes())
            Assert.Equal("SESS", decoded.SessionID)
            Assert.Equal(1, decoded.CryptType)
            Assert.Equal("GetList", decoded.FctName)
            Dim got = decoded.GetParamList()
            Assert.Equal(2, got.Count)
            Assert.Equal("Hallo", got(0).GetTypeSaveValue(Of String)())
            Assert.Equal(77, got(1).pTagID)
            Assert.Equal(42, got(1).GetTypeSaveValue(Of Integer)())
            Assert.Equal(New Byte() {9, 8, 7}, decoded.fctPayLoadData)
            Assert.Equal(3, decoded.fctData.BytesTotal)
            Assert.Equal(2, decoded.fctData.BytesEnd)
        End Sub

        <Fact>
        Public Sub AsciiTlvStream_WithTailShorterThanHeader_EndsAfterLastElement()
            Dim element As String = "00000001" & "0A" & "0000000A" & "Fahrer0001"
            Dim data As String = element & New String("0"c, 17)
            Dim nextPos As Integer = 0
            Assert.Equal(element, TLV.TLV_Factory.GetDATAofStream(data, 0, nextPos))
            Assert.Equal(-1, nextPos)
        End Sub

        <Fact>
        Public Sub RightList_EncodedAndDecoded_KeepsRights()
            Dim list As New Server.DAP_AppDefRightList
            list.Rights.Add(New Server.DAP_AppDefRightCont("Lesen", 1))
            list.Rights.Add(New Server.DAP_AppDefRightCont("Schreiben", 2))
            Dim decoded As New Server.DAP_AppDefRightList
            decoded.FromTLV(list.ToTLV())
            Assert.Equal(2, decoded.Rights.Count)
            Assert.Equal("Schreiben", decoded.Rights(1).RightName)
            Assert.Equal(2L, decoded.Rights(1).RightFlags)
        End Sub
    End Class
End Namespace
