Imports Xunit
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Milavio
Imports Weltenor.Common.DataAcc.DataTransportClasses.BLA

Namespace P015_DataTransport

    Public Class JsonApiTests

        <Fact>
        Public Sub DallavelCommand_ParsedFromJsonText()
            Dim tJson As String = "{""Cmd"":""GetShiftList"",""SID"":""abc-123"",""UID"":42,""CltSw"":""IxnoRio"",""CltVers"":""4.2""," &
                                  """Params"":[{""Name"":""Driver"",""Type"":""S"",""Value"":""0815""},{""Name"":""VehicleID"",""Type"":""I32"",""Value"":7}]}"
            Dim tCmd As New TmxDallavelCommand

            Assert.True(tCmd.FromJsonText(tJson))

            Assert.Equal("GetShiftList", tCmd.Command)
            Assert.Equal("abc-123", tCmd.SessionID)
            Assert.Equal(42, tCmd.UserId)
            Assert.Equal("4.2", tCmd.ClientSwVersion)
            Assert.Equal(2, tCmd.ParameterCount)
            Assert.Equal("0815", tCmd("Driver").Value)
            Assert.Equal(7, tCmd("VehicleID").Value)
            ' The indexer matches names exactly; GetParameterByName can ignore the case.
            Assert.Null(tCmd("vehicleid"))
            Assert.Equal(7, tCmd.GetParameterByName("vehicleid", False).Value)
        End Sub

        <Fact>
        Public Sub DallavelCommand_TextThatIsNoJsonFails()
            Dim tCmd As New TmxDallavelCommand With {.Command = "Keep"}
            Assert.False(tCmd.FromJsonText("Cmd=GetShiftList"))
            Assert.Equal("Keep", tCmd.Command)
        End Sub

        <Fact>
        Public Sub StRequest_LoginReadFromJsonText()
            Dim tReq As New TmxJsStRequest
            Assert.True(tReq.FromJsonText("{""cmd"":""Login"",""version"":1,""username"":""driver@acme"",""password"":""pw""}"))
            Assert.Equal("Login", tReq.Command)
            Assert.Equal("driver", tReq.UserName)
            Assert.Equal("acme", tReq.CompanyID)
        End Sub

        <Fact>
        Public Sub BlaTemplate_EntryTypeKeptThroughJson()
            Dim tTmpl As New QuavitoBlaTmplData With {.ID = 5, .EntryType = 2}
            Dim tJson As String = String.Empty
            Assert.True(tTmpl.ToJsonText(tJson, False))
            Dim tBack As New QuavitoBlaTmplData
            Assert.True(tBack.FromJsonText(tJson))
            Assert.Equal(2, tBack.EntryType)
        End Sub

        <Fact>
        Public Sub BlaTemplate_DallavelCmdCarriesNetPaymAndDelete()
            Dim tCmd As TmxDallavelCommand = New QuavitoBlaTmplData With {.ZhlgProvNetto = True}.GetDallavelCmd(True, False, False)
            Assert.True(CBool(tCmd("IsPaymNet").Value))
            Assert.True(CBool(tCmd("Deleted").Value))
        End Sub

    End Class

End Namespace
