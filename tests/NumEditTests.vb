''' <summary>
''' A user's keys reach the field through its own OnKeyPress and OnKeyDown, as TextBox hands them on.
''' </summary>
Friend Class TypedNumEdit
    Inherits NumEdit
    ''' <summary>
    ''' Press calls OnKeyPress directly, with no window needed, and returns Handled: True means the
    ''' field swallowed the key.
    ''' </summary>
    Public Function Press(ByVal c As Char) As Boolean
        Dim e As New KeyPressEventArgs(c)
        OnKeyPress(e)
        Return e.Handled
    End Function
    Public Sub PressKey(ByVal k As Keys)
        OnKeyDown(New KeyEventArgs(k))
    End Sub
End Class

Public Class NumEditTests

    <Fact>
    Public Sub FormulaIsWorkedOutWhenTheFieldIsLeft()
        Dim n As New NumEdit, Changed As Integer
        AddHandler n.AfterChanged, Sub(s, e) Changed += 1
        Using h As New Host(n)
            h.EnterAndLeave(n, "2*3+1")
            ' On leaving, 2*3+1 is worked out and the text replaced by 7, raising AfterChanged
            ' once.
            Assert.Equal("7", n.Text)
            Assert.Equal(1, Changed)
            Assert.True(n.NotError)
        End Using
    End Sub

    <Fact>
    Public Sub IntegerRangeRoundsAWorkedOutResultHalfToEvenAndKeepsASingleValue()
        Host.InCulture("en-US",
            Sub()
                Dim n As New NumEdit With {.RangeOfValue = NumEdit.RangeValue.Num_Integer}
                Using h As New Host(n)
                    h.EnterAndLeave(n, "15/2")
                    ' 15/2 = 7.5 gives 8 and 5/2 = 2.5 gives 2, both rounded to the even
                    ' neighbour; +07 is a single value and keeps its text as typed.
                    Assert.Equal("8", n.Text)
                    h.EnterAndLeave(n, "5/2")
                    Assert.Equal("2", n.Text)
                    h.EnterAndLeave(n, "+07")
                    Assert.Equal("+07", n.Text)
                End Using
            End Sub)
    End Sub

    <Fact>
    Public Sub OutOfRangeShowsItsMessageAndSetsNotErrorFalse()
        Dim n As New NumEdit With {.Min = 10, .Max = 20}, Changed As Integer
        AddHandler n.AfterChanged, Sub(s, e) Changed += 1
        Using h As New Host(n)
            h.EnterAndLeave(n, "5")
            ' With Min 10 and Max 20, 5 shows one message box, which Host closes and records by
            ' caption.
            Assert.Equal({"Eingabefehler"}, h.Messages)
            Assert.False(n.NotError)
            h.EnterAndLeave(n, "4*6")
            ' 4*6 is still worked out to 24 although the result is out of range, and a second
            ' message follows.
            Assert.Equal("24", n.Text)
            Assert.Equal(2, h.Messages.Count)
            Assert.False(n.NotError)
            h.EnterAndLeave(n, "15")
            Assert.True(n.NotError)
            ' Only the in-range 15 raised AfterChanged; neither out-of-range leave did.
            Assert.Equal(1, Changed)
        End Using
    End Sub

    <Fact>
    Public Sub FormulaErrorLeavesNotErrorFalseWithoutAfterChanged()
        Dim n As New NumEdit, Changed As Integer
        AddHandler n.AfterChanged, Sub(s, e) Changed += 1
        Using h As New Host(n)
            h.EnterAndLeave(n, "2*(3")
            Assert.False(n.NotError)
            ' The unclosed parenthesis keeps the text, shows no message and raises no
            ' AfterChanged.
            Assert.Equal("2*(3", n.Text)
            Assert.Equal(0, Changed)
            Assert.Empty(h.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyFieldBecomesZeroOrMinAndTheTextRangeSkipsAll()
        Dim Zero As New NumEdit, WithMin As New NumEdit With {.Min = 5}
        Dim Text As New NumEdit With {.RangeOfValue = NumEdit.RangeValue.Text}
        Using h As New Host(Zero, WithMin, Text)
            h.EnterAndLeave(Zero, "")
            h.EnterAndLeave(WithMin, "")
            h.EnterAndLeave(Text, "2*x")
            ' An empty field becomes 0, or Min when one is set; the Text range leaves 2*x unparsed
            ' and without error.
            Assert.Equal("0", Zero.Text)
            Assert.Equal("5", WithMin.Text)
            Assert.Equal("2*x", Text.Text)
            Assert.True(Text.NotError)
        End Using
    End Sub

    <Fact>
    Public Sub KeysAreFilteredByRange()
        Host.InCulture("de-DE",
            Sub()
                Dim n As New TypedNumEdit With {.RangeOfValue = NumEdit.RangeValue.Num_Integer, .Text = "3"}
                ' In de-DE the decimal separator is a comma; the integer range swallows both . and
                ' , and leaves the text unchanged.
                Assert.True(n.Press("."c))
                Assert.True(n.Press(","c))
                Assert.Equal("3", n.Text)
                n.RangeOfValue = NumEdit.RangeValue.Num_Real
                Assert.True(n.Press("."c))
                ' Under the real range a typed . is swallowed and the culture's comma added
                ' instead; a second . adds nothing once a separator is there, while , and digits
                ' are left unhandled for the TextBox to insert.
                Assert.Equal("3,", n.Text)
                Assert.True(n.Press("."c))
                Assert.Equal("3,", n.Text)
                Assert.False(n.Press(","c))
                Assert.False(n.Press("7"c))
            End Sub)
    End Sub

    <Fact>
    Public Sub EscapeRestoresTheTextOfEntryAndRaisesCancel()
        Dim n As New TypedNumEdit With {.Text = "12"}, Cancelled As Integer
        AddHandler n.Cancel, Sub(s, e) Cancelled += 1
        Using h As New Host(n)
            n.Focus()
            n.Text = "99"
            n.PressKey(Keys.Escape)
            ' Escape brings back 12, the text the field held when it got the focus, not the 99 set
            ' afterwards.
            Assert.Equal("12", n.Text)
            Assert.Equal(1, Cancelled)
        End Using
    End Sub

    <Fact>
    Public Sub ValueOfEmptyOrUnconvertibleTextPerRange()
        Host.InCulture("en-US",
            Sub()
                Dim n As New NumEdit With {.RangeOfValue = NumEdit.RangeValue.Num_Integer}
                ' For Num_Integer both empty and unconvertible text give 0, and 2.5 gives 2;
                ' Num_Real gives 2.5, and the Text range returns the text itself, empty included.
                Assert.Equal("0", n.Value)
                n.Text = "abc"
                Assert.Equal("0", n.Value)
                n.Text = "2.5"
                Assert.Equal("2", n.Value)
                n.RangeOfValue = NumEdit.RangeValue.Num_Real
                Assert.Equal("2.5", n.Value)
                n.RangeOfValue = NumEdit.RangeValue.Text
                Assert.Equal("2.5", n.Value)
                n.Text = ""
                Assert.Equal("", n.Value)
            End Sub)
    End Sub
End Class

Public Class NumComboBoxTests
    <Fact>
    Public Sub FormulaIsWorkedOutWhenTheFieldIsLeft()
        Dim n As New NumComboBox, Changed As Integer
        AddHandler n.AfterChanged, Sub(s, e) Changed += 1
        Using h As New Host(n)
            h.EnterAndLeave(n, "2*3+1")
            ' NumComboBox works a formula out on leaving just as NumEdit does.
            Assert.Equal("7", n.Text)
            Assert.Equal(1, Changed)
        End Using
    End Sub
End Class
