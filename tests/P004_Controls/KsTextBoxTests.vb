Imports Xunit
Imports ObleZa.Common.Controls.Numeric
Imports ObleZa.Common.Controls.DateAndTime

Namespace P004_Controls

    Public Class KsTextBoxTests

        <Fact>
        Public Sub NumDecTextBox_TakesValueInRange_RejectsValueOutOfRange()
            Using box As New KsNumDecTextBox()
                box.MinValue = 0D
                box.MaxValue = 10D
                box.Value = 5.5D
                Assert.Equal(5.5D, box.Value)
                Assert.Throws(Of ArgumentOutOfRangeException)(Sub() box.Value = 11D)
                Assert.Equal(5.5D, box.Value)
            End Using
        End Sub

        <Fact>
        Public Sub NumDecTextBox_ClipOnlyRoundsBeforeTheLimitCheck()
            Using box As New KsNumDecTextBox()
                box.MaxValue = 10D
                box.Value = 10.004D
                Assert.Equal(10D, box.Value)
            End Using
        End Sub

        Private Class DateBox
            Inherits KsDateTextBox
            Public Sub Validate()
                OnValidated(EventArgs.Empty)
            End Sub
        End Class

        <Fact>
        Public Sub DateTextBox_ReadsDigitShortcut_MarksTextThatIsNoDateEmpty()
            ' The office runs under German settings; the box parses with the current culture.
            Dim OldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Try
                Using box As New DateBox()
                    box.MaxValue = New Date(2099, 12, 31)
                    box.MinValue = New Date(1900, 1, 1)
                    box.Text = "1503"
                    box.Validate()
                    Assert.Equal(New Date(Today.Year, 3, 15), box.Value)
                    Assert.Equal("15.03." & Today.Year.ToString, box.Text)
                    ' Text that is no date falls below MinValue: the box is marked empty and cleared.
                    box.Text = "abc"
                    box.Validate()
                    Assert.True(box.ValueIsEmpty)
                    Assert.Equal("", box.Text)
                    Assert.Equal(New Date(1900, 1, 1), box.Value)
                    ' A date typed into the empty box is taken.
                    box.Text = "1503"
                    box.Validate()
                    Assert.False(box.ValueIsEmpty)
                    Assert.Equal(New Date(Today.Year, 3, 15), box.Value)
                End Using
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = OldCulture
            End Try
        End Sub

    End Class

End Namespace
