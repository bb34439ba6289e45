''' <summary>
''' Writes through RTFText into one RichTextBox that Host keeps alive for each test. fOutText takes
''' tags of the form &lt;/TAG/value/&gt; and writes only the value, in the style the tag names.
''' OutText and fOutText insert at the caret.
''' </summary>
Public Class RTFTextTests
    Private ReadOnly Box As New RichTextBox
    Private ReadOnly Out As New RTFText With {.RTFBox = Box}

    <Fact>
    Public Sub WritesPlainTextAndTabsAtTheCaret()
        Using h As New Host(Box)
            Out.OutText("Plain")
            Out.fOutText("a </XYZ/v/w/> b\t[2]c\t[12]|", False)
            ' \t[n] expands to n tabs, a slash inside the value is kept, and carriage returns are
            ' stripped so the comparison ignores how the box stores line breaks.
            Assert.Equal("Plain" & vbLf & "a v/w b" & vbTab & vbTab & "c" & New String(vbTab(0), 12) & "|", Box.Text.Replace(vbCr, ""))
            Box.Select(2, 0)
            ' The text goes in at the caret set by Select, not at the end: "Plain" becomes
            ' "PlINain".
            Out.OutText("IN", False)
            Assert.StartsWith("PlINain", Box.Text)
            Out.Clear()
            Assert.Equal("", Box.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EachTagWritesItsStyle()
        ' Mono's RichTextBox takes the font set at the caret only in an empty box.
        Using h As New Host(Box)
            For Each t In {("BOLD", FontStyle.Bold), ("unl", FontStyle.Underline), ("ITA", FontStyle.Italic), ("STO", FontStyle.Strikeout), ("XYZ", FontStyle.Regular)}
                Out.Clear()
                Out.fOutText("</" & t.Item1 & "/value/>", False)
                Assert.Equal("value", Box.Text)
                Box.Select(0, 5)
                ' The lower-case "unl" still gives Underline, and an unknown name such as XYZ
                ' leaves the text Regular.
                Assert.Equal(t.Item2, Box.SelectionFont.Style)
            Next
        End Using
    End Sub
End Class
