Imports Xunit
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.Tools.Security
Imports Weltenor.Common.Tools.DB
Imports Weltenor.Common.WorkHandler

Namespace P011_WeltenorCommon

    Public Class ProgressResultTests

        <Fact>
        Public Sub ResultInfoSetDecodesServerLines()
            Dim Data As String = "002#4711" & vbCrLf & "004#BLOB!QuavitoSelItmLstBIN" & vbCrLf & "005#1" & vbCrLf &
                                 "006#AES" & vbCrLf & "007#aGFzaDE=" & vbCrLf & "008#aGFzaDI=" & vbCrLf & "009#5"
            Dim Rs As New TmxProgressResultInfoSet
            Assert.True(Rs.FormDataString(Data))
            Assert.Equal(4711L, Rs.DataLength)
            Assert.Equal("BLOB!QuavitoSelItmLstBIN", Rs.DataType)
            Assert.True(Rs.IsCrypted)
            Assert.Equal("AES", Rs.CryptionType)
            Assert.Equal("aGFzaDE=", Rs.DataHash)
            Assert.Equal("aGFzaDI=", Rs.CryptHash)
            Assert.Equal(QuavitoProgressHdlr.QuavitoPrgHdrNativeType.BLOB, Rs.NativeDataType)
            Assert.False(Rs.TaskNotReady)
        End Sub

        <Fact>
        Public Sub ResultInfoSetSkipsBadLinesAndTracksNotReady()
            Dim Rs As New TmxProgressResultInfoSet
            ' A line without code, an unreadable length and a crypt flag other than "1" change nothing.
            Assert.True(Rs.FormDataString("xx" & vbCrLf & "002#abc" & vbCrLf & "005#true" & vbCrLf & "103#Task not ready"))
            Assert.Equal(0L, Rs.DataLength)
            Assert.False(Rs.IsCrypted)
            Assert.True(Rs.TaskNotReady)
            ' The written form reads back; without a 103 line the task counts as ready again.
            Assert.True(Rs.FormDataString(Rs.ToDataString()))
            Assert.True(Rs.TaskNotReady)
            Assert.True(Rs.FormDataString("004#QuavitoMsg"))
            Assert.False(Rs.TaskNotReady)
        End Sub

        <Fact>
        Public Sub ResultInfoSetJsonRoundTrip()
            Dim Rs As New TmxProgressResultInfoSet
            Rs.DataLength = 12
            Rs.DataType = "QuavitoMsg"
            Rs.IsCrypted = True
            Rs.DataHash = "h1"
            Rs.NativeDataType = QuavitoProgressHdlr.QuavitoPrgHdrNativeType.UTF8String
            Dim Txt As String = Nothing
            Assert.True(Rs.ToJsonText(Txt, False))
            Dim Back As New TmxProgressResultInfoSet
            Assert.True(Back.FromJsonText(Txt))
            Assert.Equal(12L, Back.DataLength)
            Assert.Equal("QuavitoMsg", Back.DataType)
            Assert.True(Back.IsCrypted)
            Assert.Equal("h1", Back.DataHash)
            Assert.Equal(QuavitoProgressHdlr.QuavitoPrgHdrNativeType.UTF8String, Back.NativeDataType)
        End Sub

        <Fact>
        Public Sub ParametersTravelAsLinesAndReadBack()
            Dim Prm As New TmxParameters
            Prm.DataType = Prm.TmxHttpDataType
            Prm.Add(New QuavitoParamItem("fkTaxiID", 17, QuavitoParamDataTypes.Int32))
            Prm.Add(New QuavitoParamItem("Name", "Müller|Taxi", QuavitoParamDataTypes.StrUTF8))
            Prm.Add(New QuavitoParamItem("Active", True))
            Dim Back As New TmxParameters
            Assert.True(Back.FromString(Prm.ToString(True), True))
            Assert.Equal("xTmxParamCollDex", Back.DataType)
            Assert.Equal(3, Back.Count)
            Assert.Equal(17, Back.ParamByName("fkTaxiID").Int32)
            Assert.Equal("Müller|Taxi", Back.ParamByName("Name").String)
            Assert.True(Back.ParamByName("Active").Boolean)
            ' A missing name gives an empty item, not an exception.
            Assert.Equal(String.Empty, Back.ParamByName("nope").String)
        End Sub

    End Class

    Public Class SecurityTests

        Private Shared Function PwdHash(ByVal Pwd As String) As String
            Dim Hsh As New QuavitoHashCodes
            Hsh.DataToHashUCString = Pwd
            Assert.True(Hsh.ComputeSHA1())
            Return Hsh.HashAsBase64
        End Function

        <Fact>
        Public Sub PasswordHashIsStableAndDiffersPerInput()
            Assert.Equal(PwdHash("Taxi#2010"), PwdHash("Taxi#2010"))
            Assert.NotEqual(PwdHash("Taxi#2010"), PwdHash("Taxi#2011"))
        End Sub

    End Class

    Public Class BackgroundWorkTests

        <Fact>
        Public Sub DbReachCheckKeepsMonitoringWhenPingCannotResolveServer()
            Using Chk As New QuavitoDbReachCheck()
                Assert.True(Chk.Start("no-such-host.invalid", True, 5))
                Dim Until As DateTime = Now.AddSeconds(10)
                Do While Chk.LastMessage.Length = 0 And Now < Until
                    Threading.Thread.Sleep(50)
                Loop
                Threading.Thread.Sleep(100)
                Assert.True(Chk.IsWorking)
                Assert.False(Chk.ServerIsReachable)
                Assert.Contains("Error on ""Ping""", Chk.LastMessage)
                Assert.True(Chk.Stop())
            End Using
        End Sub

        Private Class SilentWorker : Inherits QuavitoWHWorkerClass
            Protected Overrides Sub WriteTraceItm(ByVal Source As String, ByVal MsgStr As String)
            End Sub
            Protected Overrides Sub WriteTraceItm(ByVal Source As String, ByVal MsgStr As String, ByVal Excpt As Exception)
            End Sub
            Protected Overrides Sub WriteTimeItm()
            End Sub
            Protected Overrides Sub DisposeMe()
            End Sub
            Public Overrides Function InitWorker(ByVal Params() As Object) As Boolean
                _Creator = CType(Params(0), IQuavitoWHWorkerCreatorInterface)
                _InitSuccessful = True
                Return True
            End Function
        End Class

        ' Has no routine for any request, so each request ends with error 105.
        Private Class NoRoutineCreator : Implements IQuavitoWHWorkerCreatorInterface
            Public Function W1(ByVal Request As Object) As IQuavitoWHWorkFctnInterface Implements IQuavitoWHWorkerCreatorInterface.GetWorker
                Return Nothing
            End Function
            Public Function W2(ByVal Request As Object, ByRef IsOk As Boolean) As IQuavitoWHWorkFctnInterface Implements IQuavitoWHWorkerCreatorInterface.GetWorker
                Return Nothing
            End Function
            Public Function W3(ByVal RqstTsk As QuavitoWHReqTaskHandler) As IQuavitoWHWorkFctnInterface Implements IQuavitoWHWorkerCreatorInterface.GetWorker
                Return Nothing
            End Function
            Public Function W4(ByVal RqstTsk As QuavitoWHReqTaskHandler, ByRef IsOk As Boolean) As IQuavitoWHWorkFctnInterface Implements IQuavitoWHWorkerCreatorInterface.GetWorker
                Return Nothing
            End Function
            Public Property Logger As Object Implements IQuavitoWHWorkerCreatorInterface.Logger
        End Class

        <Fact>
        Public Sub WorkerTakesTheNextRequestAfterTheFirstEnds()
            Dim Tasks As New QuavitoHWReqTaskColl
            For Each ID As String In {"r1", "r2"}
                Dim T As New QuavitoWHReqTaskHandler
                T.AddReceiveItm(New QuavitoWHdataItem(ID, True, "Fahrt"))
                T.GetNextReceiveItm()
                Tasks.AddReqTask(T)
            Next
            Using W As New SilentWorker
                W.InitWorker({New NoRoutineCreator})
                W.StartWork(Tasks)
                Dim Until As DateTime = Now.AddSeconds(3)
                Do While W.State = QuavitoWHWorkerStates.Bussy And Now < Until
                    Threading.Thread.Sleep(10)
                Loop
                Assert.Equal(QuavitoWHWorkerStates.Idle, W.State)
                W.StartWork(Tasks)
                Assert.Equal(W.WorkerID, Tasks("r1").WorkerID)
                Assert.Equal(W.WorkerID, Tasks("r2").WorkerID)
            End Using
        End Sub

    End Class

End Namespace
