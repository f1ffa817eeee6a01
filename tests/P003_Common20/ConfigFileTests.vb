Imports Xunit
Imports ObleZa.Common20.FileHandling

Namespace P003_Common20

    Public Class ConfigFileTests

        <Fact>
        Public Sub ConfigFile_WrittenAndRead_KeepsHeaderAndEntries()
            Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "P003_" & Guid.NewGuid().ToString("N"), "test.cfg")
            Try
                Dim Cfg As New KsConfigFile With {.FileName = FileName, .Title = "IxnoRio", .Description = "Zentrale"}
                Cfg.ValStr("Server") = "127.0.0.1"
                Cfg.ValInt("Port") = 1433
                Cfg.ValBool("UseSsl") = True
                Assert.True(Cfg.WriteFile())

                Dim Back As New KsConfigFile With {.FileName = FileName}
                Assert.True(Back.ReadFile())
                Assert.Equal("IxnoRio", Back.Title)
                Assert.Equal("Zentrale", Back.Description)
                Assert.Equal("127.0.0.1", Back.ValStr("Server"))
                Assert.Equal(1433, Back.ValInt("Port"))
                Assert.True(Back.ValBool("UseSsl"))
            Finally
                If IO.File.Exists(FileName) Then IO.Directory.Delete(IO.Path.GetDirectoryName(FileName), True)
            End Try
        End Sub

        <Fact>
        Public Sub ConfigFile_ReadMissingFile_ReturnsFalse()
            Dim Cfg As New KsConfigFile With {.FileName = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".cfg")}
            Assert.False(Cfg.ReadFile())
        End Sub

        <Fact>
        Public Sub ConfigFile_WithFullHistory_WritesNewestChanges()
            Dim FileName As String = IO.Path.Combine(IO.Path.GetTempPath(), "P003_" & Guid.NewGuid().ToString("N"), "hist.cfg")
            Try
                Dim Cfg As New KsConfigFile With {.FileName = FileName, .MaxChangeEntries = 5}
                For Nr As Integer = 1 To 6
                    Cfg.AddChange(New KsSettingChange("chef", "Änderung " & Nr) With {.ChangeDate = New Date(2024, 1, Nr)})
                Next
                Assert.True(Cfg.WriteFile())

                Dim Back As New KsConfigFile With {.FileName = FileName}
                Assert.True(Back.ReadFile())
                Dim Changes As Collection = Back.GetChanges(False)
                Assert.Equal(5, Changes.Count)
                Assert.Equal("Änderung 2", CType(Changes(1), KsSettingChange).Comment)
                Assert.Equal("Änderung 6", CType(Changes(5), KsSettingChange).Comment)
            Finally
                If IO.File.Exists(FileName) Then IO.Directory.Delete(IO.Path.GetDirectoryName(FileName), True)
            End Try
        End Sub

    End Class

End Namespace
