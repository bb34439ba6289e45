''' <summary>
''' Checks the formula evaluator through the shared ADFormularParser.Obj, which Parse reloads with
''' each new text, so every result must be read before the next Parse. The checks cover precedence,
''' left-to-right grouping, signs, the culture's decimal separator, malformed input and which texts
''' count as one value.
''' </summary>
Public Class ParserTests
    Private Shared Function Parse(ByVal Text As String) As ADFormularParser
        ADFormularParser.Obj.Formular = Text
        Return ADFormularParser.Obj
    End Function

    <Fact>
    Public Sub PrecedenceParenthesesAndSigns()
        Host.InCulture("en-US",
            Sub()
                Assert.Equal(7.0, Parse("1 + 2 * 3").Result)
                Assert.Equal(9.0, Parse("(1+2)*3").Result)
                ' Grouping runs left to right: (8/2)/2 = 2 rather than 8/(2/2) = 8, and (4-2)-1 =
                ' 1 rather than 3.
                Assert.Equal(2.0, Parse("8/2/2").Result)
                Assert.Equal(1.0, Parse("4-2-1").Result)
                Assert.Equal(-1.5, Parse("-(1+2)/2").Result)
                ' A minus right after an operator is a sign: 2*(-3) = -6, with no error.
                Assert.Equal(-6.0, Parse("2*-3").Result)
                Assert.False(Parse("2*-3").IsError)
            End Sub)
    End Sub

    <Fact>
    Public Sub NumbersTakeTheCultureSeparator()
        ' Under de-DE the comma is the decimal point, 1.5 * 2.5 = 3.75, and a period makes the
        ' formula an error.
        Host.InCulture("de-DE", Sub() Assert.Equal(3.75, Parse("1,5*2,5").Result))
        Host.InCulture("de-DE", Sub() Assert.True(Parse("1.5").IsError))
    End Sub

    <Theory>
    <InlineData("1/0")>
    <InlineData("2*(3")>
    <InlineData("2)")>
    <InlineData("2*")>
    Public Sub ErrorsForNoFormulaAndDivisionByZero(ByVal Text As String)
        ' An error result is never a one-value result as well.
        Assert.True(Parse(Text).IsError)
        Assert.False(Parse(Text).IsOneValue)
    End Sub

    <Fact>
    Public Sub OneValueIsASingleNumberWithItsSign()
        ' Only a bare number with at most one sign qualifies; a sum, parentheses or a doubled sign
        ' all count as formulas.
        Assert.True(Parse("-12").IsOneValue)
        Assert.True(Parse("+5").IsOneValue)
        Assert.False(Parse("5+0").IsOneValue)
        Assert.False(Parse("(5)").IsOneValue)
        Assert.False(Parse("--5").IsOneValue)
    End Sub
End Class
