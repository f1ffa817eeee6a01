Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Xunit
Imports Tests.StandIn

Namespace P019_IxnoRio

    ''' <summary>
    ''' "Fahrzeuge / Stammdaten" (entry 102: vehicle list, vehicle read, messages and breaks) and "Fahrzeuge /
    ''' Aktivität" (entry 2, behind the tariff) against the data-server stand-in, in the German culture the client
    ''' is made for (its date boxes read their text in it).
    ''' </summary>
    Public Class VehicleTests

        Private Shared Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
            Return CType(Parent.Controls.Find(Name, True)(0), T)
        End Function

        ''' <summary>A list row's cells as text, joined with ;.</summary>
        Private Shared Function Row(ByVal Lst As ccQuavitoList, ByVal I As Integer) As String
            Return String.Join(";", Lst.Rows(I).Cast(Of Object).Select(Function(it) Convert.ToString(it.Value)))
        End Function

        ''' <summary>The row chosen as the user does: marked, then Enter (the lists take it as a double click).</summary>
        Private Shared Sub Choose(ByVal S As ClientSession, ByVal Lst As ccQuavitoList, ByVal I As Integer)
            Lst.SelectedIndex = I
            S.Pump(200)
            S.Key(Lst, Keys.Enter)
        End Sub

        <Fact>
        Public Sub MasterData_VehicleChosen_ReadIntoTheInfoTab()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                    S.Messages.Clear()  ' the current appointments shown after the login
                    Dim Scr As Control = S.Open(102)
                    Dim Lst As ccQuavitoList = Find(Of ccQuavitoList)(Scr, "lvwSel")
                    Assert.Equal({"1;B-TX 101;;MSG!", "2;B-TX 102;BP;MSG"}, {Row(Lst, 0), Row(Lst, 1)})

                    Choose(S, Lst, 0)
                    Dim Info As Control = Find(Of Control)(Scr, "FzgInfo")
                    Assert.True(Info.Visible)
                    Assert.Equal("B-TX 101", Find(Of Label)(Info, "lblFzgKennz").Text)
                    Assert.Equal("Mercedes / E 220", Find(Of Label)(Info, "lblFzgHerst").Text)
                    Assert.Equal("Berlin", Find(Of Label)(Info, "lblKnzTGeb").Text)
                    Assert.Equal("LABO Berlin", Find(Of Label)(Info, "lblKnzBeh").Text)
                    Assert.Equal("TS-0011", Find(Of Label)(Info, "lblTimSnr").Text)
                    Assert.Equal("30.06.2028", Find(Of Label)(Info, "lblTimZertBis").Text)
                    Assert.Equal("unbegrenzt", Find(Of Label)(Info, "lblFzgBis").Text)
                    Assert.Empty(S.Messages)
                End Sub)
            End Using
        End Sub

        ''' <summary>B-TX 101 with a second open message (its certificate runs out, besides the lost data transfer): marked in
        ''' the list, it shows both, one in each message panel.</summary>
        <Fact>
        Public Sub MasterData_VehicleWithTwoMessages_MarkedShowsBoth()
            Using Srv As New StandInServer()
                Dim Msg As DataServer.DataRecord = DataServer.DataStore.Table("vehicle_messages.txt").AddNew("Test")
                Msg("vehicle") = "1" : Msg("type") = "1000" : Msg("created") = "2026-12-02 08:00"
                Msg("text") = "Das Zertifikat der TIM-Karte TS-0011 läuft ab." : Msg("guid") = Guid.NewGuid.ToString
                ClientSession.Run(Srv, Sub(S)
                    S.Messages.Clear()  ' the current appointments shown after the login
                    Dim Scr As Control = S.Open(102)
                    Find(Of ccQuavitoList)(Scr, "lvwSel").SelectedIndex = 0
                    S.Pump(300)
                    Assert.True(Find(Of Control)(Scr, "FzgMsg2").Visible)
                    Assert.Equal({"!!! KEINE DATENÜBERTRAGUNG !!!", "Zertifikat läuft ab!"},
                                 {Find(Of Label)(Find(Of Control)(Scr, "FzgMsg1"), "lblType").Text, Find(Of Label)(Find(Of Control)(Scr, "FzgMsg2"), "lblType").Text})
                End Sub)
            End Using
        End Sub

        <Fact>
        Public Sub Break_EnteredForAVehicle_WrittenBackAndShownAfterTheReload()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                    S.Messages.Clear()  ' the current appointments shown after the login
                    Dim Scr As Control = S.Open(102)
                    Dim Lst As ccQuavitoList = Find(Of ccQuavitoList)(Scr, "lvwSel")
                    Lst.SelectedIndex = 0
                    S.Pump(300)
                    Dim Ok As ccQuavitoButton = Find(Of ccQuavitoButton)(Scr, "btnOK")
                    Assert.Equal("Neu anlegen", Ok.Text)
                    Find(Of ccQuavitoTextBoxDate)(Scr, "tmxTxtDteBis").Value = Date.Today.AddDays(10)
                    S.Click(Ok)
                    S.WaitFor(Function() Row(Lst, 0) = "1;B-TX 101;BP;MSG!")

                    Assert.Equal({"Test", "3", "1", "1", Date.Today.ToString("yyyy-MM-dd"), Date.Today.AddDays(10).ToString("yyyy-MM-dd"), "0"}, Srv.Rows("vehicle_breaks.txt").Last)
                    Assert.Equal("Übernehmen", Ok.Text)
                    Assert.True(Find(Of Control)(Scr, "btnDel").Visible)
                    Assert.Empty(S.Messages)
                End Sub)
            End Using
        End Sub

        ''' <summary>B-TX 102's break into next year (planned ahead): its end shown as it is, confirmed with Enter and
        ''' written back unchanged.</summary>
        <Fact>
        Public Sub Break_IntoNextYear_ShownAndWrittenBackUnchanged()
            Using Srv As New StandInServer()
                Dim Break As String() = Srv.Rows("vehicle_breaks.txt")(0)
                ClientSession.Run(Srv, Sub(S)
                    S.Messages.Clear()  ' the current appointments shown after the login
                    Dim Scr As Control = S.Open(102)
                    Find(Of ccQuavitoList)(Scr, "lvwSel").SelectedIndex = 1
                    S.Pump(300)
                    Dim UpTo As ccQuavitoTextBoxDate = Find(Of ccQuavitoTextBoxDate)(Scr, "tmxTxtDteBis")
                    S.Key(UpTo, Keys.Enter)
                    Assert.Equal("18.01.2027", UpTo.Text)
                    S.Click(Find(Of ccQuavitoButton)(Scr, "btnOK"))
                    Assert.Empty(S.Messages)
                End Sub)
                Assert.Equal(Break, Srv.Rows("vehicle_breaks.txt")(0))
            End Using
        End Sub

        <Fact>
        Public Sub Break_ShorterThanFiveDays_RefusedBeforeAnythingIsSent()
            Using Srv As New StandInServer()
                ClientSession.Run(Srv, Sub(S)
                    S.Messages.Clear()  ' the current appointments shown after the login
                    Dim Scr As Control = S.Open(102)
                    Find(Of ccQuavitoList)(Scr, "lvwSel").SelectedIndex = 0
                    S.Pump(300)
                    Find(Of ccQuavitoTextBoxDate)(Scr, "tmxTxtDteBis").Value = Date.Today.AddDays(2)
                    S.Click(Find(Of ccQuavitoButton)(Scr, "btnOK"))
                    S.WaitFor(Function() S.Messages.Count > 0)

                    Assert.Equal({"Betriebspausen unter 5 Tagen Länge brauchen (und können) nicht eingegeben werden."}, S.Messages)
                    Assert.Equal(2, Srv.Rows("vehicle_breaks.txt").Length)
                    Assert.Equal("Neu anlegen", Find(Of ccQuavitoButton)(Scr, "btnOK").Text)
                End Sub)
            End Using
        End Sub

        <Fact>
        Public Sub Activity_Refreshed_ListsEachVehiclesLastActivity_DoubleClickShowsItsShift()
            Using Srv As New StandInServer(GrantTariff:=True)
                ClientSession.Run(Srv, Sub(S)
                    S.Messages.Clear()  ' the current appointments shown after the login
                    Dim Scr As Control = S.Open(2)
                    Dim Lst As ccQuavitoList = Find(Of ccQuavitoList)(Scr, "lvwSel")
                    S.WaitFor(Function() Lst.Rows.Count = 2)
                    Assert.StartsWith("1;B-TX 101;Schulz, Jonas;03.11.2026 13:00:00;Schichtende;", Row(Lst, 0))
                    Assert.StartsWith("2;B-TX 102;Becker, Anna;04.11.2026 16:10:00;Stromausfall;", Row(Lst, 1))

                    Dim Shown As New List(Of String), EmptyKm As String = Nothing
                    S.OnModal(Function(F As Form)
                                  If F.GetType.Name <> "frmShiftInfo_01" Then Return False
                                  Dim Events As ccQuavitoList = Find(Of ccQuavitoList)(F, "lvwSel")
                                  EmptyKm = Events.Footers(5).Text
                                  Shown.Add(Find(Of Label)(F, "lblFhr").Text & " / " & Find(Of Label)(F, "lblKennz").Text & " / " & Find(Of Label)(F, "lblUms").Text)
                                  Shown.AddRange(Enumerable.Range(0, Events.Rows.Count).Select(Function(I) Convert.ToString(Events.Rows(I).ListItem(0).Value)))
                                  F.Close()
                                  Return True
                              End Function)
                    Choose(S, Lst, 0)
                    S.WaitFor(Function() Shown.Count > 0)

                    Assert.Equal({"Schulz, Jonas / B-TX 101 / 88,05", "Schichtbeginn", "Fahrt (Taxameter)", "Fahrt (Taxameter)", "Fahrt (Taxameter)",
                                  "Pause (Taxameter)", "Schichtende"}, Shown)
                    Assert.Equal("21,0", EmptyKm)
                    Assert.Empty(S.Messages)
                End Sub)
            End Using
        End Sub

    End Class

End Namespace
