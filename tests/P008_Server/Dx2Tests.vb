Imports Xunit
Imports ObleZa.Common.Server
Imports ObleZa.Common.Server.DEX2

Namespace P008_Server

    Public Class Dx2Tests

        <Fact>
        Public Sub EmptyFinalResponseChunkMarksTaskComplete()
            Dim Task As New KsDx2TaskObj(300, "t1")
            Assert.True(Task.AddRspData("Fahrt 17", 0UL, 8UL, False))
            Assert.True(Task.AddRspData(String.Empty, 8UL, 8UL, True))
            Assert.True(Task.RespondeDataComplete)
            Assert.Equal(1, Task.CountRespData)
        End Sub

        <Fact>
        Public Sub SuffixRangeAsksForTheLastBytes()
            Dim Start As Long, [End] As Long
            Assert.True(KsSvrHelpers.GetRange("bytes=-500", Start, [End]))
            Assert.Equal(-500L, Start)
            Assert.Equal(-1L, [End])
            Assert.True(KsSvrHelpers.GetRange("bytes=100-199", Start, [End]))
            Assert.Equal(100L, Start)
            Assert.Equal(199L, [End])
        End Sub

        <Fact>
        Public Sub TraficEntryOfTaskStatesIsWritten()
            Dim Lggr As New KsTcpSvrCommonLogger("")
            Assert.True(Lggr.AddTraficEntry(New KsDx2TaskStates("t1")))
        End Sub

    End Class

End Namespace
