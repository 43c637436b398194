''' <summary>The field rules that the conversion rests on: counting and picking comma-separated fields.</summary>
Public Class FieldRuleTests

    <Fact>
    Public Sub GetArgcCountsFields()
        Assert.Equal(0S, NseLibv9.GetArgc(""))
        Assert.Equal(0S, NseLibv9.GetArgc(Nothing))
        Assert.Equal(1S, NseLibv9.GetArgc("a"))
        ' Empty fields count too: "a,,b," has three commas and so four fields, the trailing empty
        ' one included.
        Assert.Equal(4S, NseLibv9.GetArgc("a,,b,"))
    End Sub

    <Fact>
    Public Sub GetArgvPicksTheNumberedField()
        Assert.Equal("a", NseLibv9.GetArgv("a,b,,d", 1))
        Assert.Equal("b", NseLibv9.GetArgv("a,b,,d", 2))
        Assert.Equal("", NseLibv9.GetArgv("a,b,,d", 3))
        Assert.Equal("d", NseLibv9.GetArgv("a,b,,d", 4))
        ' A number past the last field returns the last field, so 9 on four fields gives "d".
        Assert.Equal("d", NseLibv9.GetArgv("a,b,,d", 9))
    End Sub

End Class
