''' <summary>Jobs 1 to 4: math, text, regular expressions and logic values.</summary>
Public Class TextAndMathTests
    <Fact>
    Public Sub MathHelpersMapRandomAndModulo()
        ' 5 is halfway through 0 to 10, so it maps halfway through 100 to 200: 150.
        Assert.Equal(150.0, CDbl(AdvancedMath.Map(5, 0, 10, 100, 200)))
        Dim seen As New HashSet(Of Double)
        For i As Integer = 1 To 200
            seen.Add(CDbl(AdvancedMath.RandomNumber(7, 3)))
            seen.Add(If(CBool(AdvancedMath.RandomBoolean()), 1.0, 0.0))
        Next
        ' 200 draws must hit every whole number from 3 to 7 although the bounds come high first,
        ' plus 0 and 1 from the booleans, and never anything else.
        Assert.Equal({0.0, 1.0, 3.0, 4.0, 5.0, 6.0, 7.0}, seen.OrderBy(Function(n) n).ToArray())
        ' -7 = -2 × 3 - 1: the result keeps the sign of the dividend, not the 2 of a floored
        ' modulo.
        Assert.Equal(-1.0, CDbl(AdvancedMath.Modulo(-7, 3)))
    End Sub

    <Fact>
    Public Sub TextHelpersReplaceSplitAndJoin()
        ' Arguments run text, replacement, search, so each space becomes a dash.
        Assert.Equal("a-b-c", CStr(AdvancedText.Replace("a b c", "-", " ")))
        Dim items As Primitive = AdvancedText.Split("a,,b", ",")
        Assert.Equal(3.0, CDbl(items.GetItemCount()))
        Assert.Equal("a", CStr(items(0)))
        ' The empty piece between the two commas is kept as its own item.
        Assert.Equal("", CStr(items(1)))
        Assert.Equal("b", CStr(items(2)))
        Assert.Equal("a,,b", CStr(AdvancedText.Join(items, ",")))
        ' Join counts from the Small Basic array's first index, 1; the empty item 0 adds no delimiter.
        Dim list As New Dictionary(Of Primitive, Primitive) From {{1, "x"}, {2, "y"}, {3, "z"}}
        Assert.Equal("x;y;z", CStr(AdvancedText.Join(New Primitive(list), ";")))
    End Sub

    <Fact>
    Public Sub RegularExpressionsReplaceMatchAndGroup()
        Assert.Equal("#-#", CStr(AdvancedText.RegexReplace("12-34", "#", "\d+")))
        ' Only the first two of the four matches of c are replaced.
        Assert.Equal("aXbXcc", CStr(AdvancedText.RegexReplaceRange("acbccc", "X", "c", 1, 2)))
        Dim matches As Primitive = AdvancedText.RegexMatches("a1b22c333", "\d+")
        Assert.Equal({"1", "22", "333"}, {CStr(matches(0)), CStr(matches(1)), CStr(matches(2))})
        ' The group that took no part is skipped, so group 3 moves down to index 2.
        Dim groups As Primitive = AdvancedText.RegexGroups("key=value", "(\w+)(:)?=(\w+)")
        Assert.Equal({"key=value", "key", "value"}, {CStr(groups(0)), CStr(groups(1)), CStr(groups(2))})
        Assert.True(CBool(AdvancedText.RegexCheckValidity("^a+$")))
    End Sub

    <Fact>
    Public Sub InvalidRegexFillsTheLastErrorButCheckValidityDoesNot()
        Dim drain As Primitive = Errors.LastErrorReason
        Assert.False(CBool(AdvancedText.RegexCheckValidity("(")))
        Assert.False(CBool(Errors.LastErrorReason))
        ' Reading the reason inside AssertFails does not clear the object, which still names the
        ' failing member.
        AssertFails("ParameterInvalid", Function() AdvancedText.RegexMatches("abc", "("))
        Assert.Equal("AdvancedText.RegexMatches", CStr(Errors.LastErrorObject))
        ' No match is False as well, but records nothing.
        Assert.False(CBool(AdvancedText.RegexGroups("abc", "\d")))
        Assert.False(CBool(Errors.LastErrorReason))
    End Sub

    <Fact>
    Public Sub LogicValues()
        Assert.True(CBool(Logic.True))
        Assert.False(CBool(Logic.False))
        Assert.True(CBool(Logic.Not(Logic.False)))
        ' The text True counts as true, so its negation is False.
        Assert.False(CBool(Logic.Not("True")))
    End Sub
End Class
