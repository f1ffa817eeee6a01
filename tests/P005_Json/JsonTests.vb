Imports Xunit
Imports ObleZa.Common.Json

Namespace P005_Json

    Public Class JsonTests

        <Fact>
        Public Sub ObjectWithNestedArrayParsesAndWritesBack()
            Dim Txt As String = "{""name"":""Taxi \""7\"" A\/B\n"",""km"":12.5,""cnt"":-3,""ok"":true,""off"":false,""none"":null,""list"":[1,""x"",{""d"":2},[true]]}"
            Dim Obj As New KsJsnObject
            Assert.True(Obj.FromJson(Txt))
            Assert.Equal(7, Obj.ItemCount)
            Dim Cnv As New KsJsnValueConverter
            Assert.Equal("Taxi ""7"" A/B" & vbLf, Cnv.GetStringOfItem(Obj("name")))
            Dim Hdl As New KsJsnObjHandler
            Dim IsNull As Boolean = False
            Assert.True(Hdl.GetValOfObjNULL(Obj, "none", IsNull))
            Assert.True(IsNull)
            Dim Arr As KsJsnArray = Nothing
            Assert.True(Hdl.GetValOfObjJsArray(Obj, "list", Arr))
            Assert.Equal(4, Arr.ItemCount)
            Assert.IsType(Of KsJsnObject)(Arr(2))

            Dim Back As String = String.Empty
            Assert.True(Obj.ToJson(Back, False))
            Assert.Equal(Txt, Back)

            ' Formatted text reads back to the same object.
            Dim Fmt As String = String.Empty
            Assert.True(Obj.ToJson(Fmt, True))
            Dim Again As New KsJsnObject
            Assert.True(Again.FromJson(Fmt))
            Assert.True(Again.ToJson(Back, False))
            Assert.Equal(Txt, Back)
        End Sub

        <Fact>
        Public Sub SettersBuildElementsOfTheirType()
            Dim Obj As New KsJsnObject
            Dim Hdl As New KsJsnObjHandler
            Assert.True(Hdl.SetValOfObjBinary(Obj, "bin", New Byte() {1, 2, 3}))
            Assert.True(Hdl.SetValOfObjJsNULL(Obj, "n"))
            Dim Bin As Byte() = Nothing
            Assert.True(Hdl.GetValOfObjBinary(Obj, "bin", Bin))
            Assert.Equal(New Byte() {1, 2, 3}, Bin)
            Dim Txt As String = String.Empty
            Assert.True(Obj.ToJson(Txt, False))
            Assert.Equal("{""bin"":""AQID"",""n"":null}", Txt)

            ' A date written with a format reads back with it; a non-string element is refused.
            Dim Dt As New DateTime(2026, 3, 4, 5, 6, 7)
            Assert.True(Hdl.SetValOfObjDate(Obj, "d", "KsDT", Dt))
            Dim Back As DateTime
            Assert.True(Hdl.GetValOfObjDate(Obj, "d", "KsDT", Back))
            Assert.Equal(Dt, Back)
            Assert.False(Hdl.GetValOfObjDate(Obj, "n", "KsDT", Back))
        End Sub

        <Fact>
        Public Sub MalformedTextIsRejected()
            Assert.False(New KsJsnObject().FromJson("{""a"":1"))
            Assert.False(New KsJsnObject().FromJson("{""a"":[1,2}"))
            Assert.False(New KsJsnObject().FromJson("{""a"" 1}"))
            Assert.False(New KsJsnArray().FromJson("[""a"":1]"))
        End Sub

        <Fact>
        Public Sub NestedObjectWithBraceInTextParses()
            Dim Obj As New KsJsnObject
            Dim Txt As String = "{""o"":{""t"":""x}y""},""n"":2}"
            Assert.True(Obj.FromJson(Txt))
            Assert.Equal(2, Obj.ItemCount)
            Dim Back As String = String.Empty
            Assert.True(Obj.ToJson(Back, False))
            Assert.Equal(Txt, Back)
        End Sub

    End Class

End Namespace
