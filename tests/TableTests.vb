''' <summary>
''' Paints Table instances onto a white bitmap and checks single pixels. Grid lines must be black,
''' the fixed first row and column LightGray by default, and the other cells white. Host.Ink gives a
''' Rectangle for the drawn marks in a region, which the checks compare with cell bounds to place
''' text, rotated text and selection frames. The setters RowHeight, ColWidth and Cols must recompute
''' the size and the layout that Draw uses. FStringTests checks the same tag markup when drawn alone
''' at a point.
''' </summary>
Public Class TableTests
    ' 3 columns of 100 and 4 rows of 25 pixels from (10, 10).
    Private Shared Function NewTable() As Table
        Dim t As New Table
        ' The 300 by 100 area is split evenly: 300 / 3 = 100 per column and 100 / 4 = 25 per row.
        t.Init(10, 10, 300, 100, 3, 4)
        Return t
    End Function

    Private Shared Function Paint(ByVal Draw As Action(Of Graphics)) As Bitmap
        ' 330 by 130 leaves a 10-pixel margin beyond the right edge at 310 and the bottom edge at
        ' 110.
        Dim bm As New Bitmap(330, 130)
        Using g As Graphics = Graphics.FromImage(bm)
            g.Clear(Color.White)
            Draw(g)
        End Using
        Return bm
    End Function

    <Fact>
    Public Sub DrawsCellsFixedRowsAndColumnsAndText()
        Dim t = NewTable()
        Dim bm = Paint(Sub(g)
                           t.Draw(g)
                           ' Row 2, column 1 spans x 110 to 210 and y 60 to 85, so centred text
                           ' has its middle near x 160.
                           t.TextMatrix(g, 2, 1, "ABC")
                       End Sub)
        ' The vertical lines at x = 10 + 100k are sampled in row 2 at y 60.
        For Each x In {10, 110, 210, 310}
            Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(x, 60).ToArgb())
        Next
        ' The horizontal lines at y = 10 + 25k are sampled in the last column.
        For Each y In {10, 35, 60, 85, 110}
            Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(250, y).ToArgb())
        Next
        ' (150, 20) lies in fixed row 0 and (50, 100) in fixed column 0, while (250, 100) is an
        ' ordinary cell.
        Assert.Equal(Color.LightGray.ToArgb(), bm.GetPixel(150, 20).ToArgb())
        Assert.Equal(Color.LightGray.ToArgb(), bm.GetPixel(50, 100).ToArgb())
        Assert.Equal(Color.White.ToArgb(), bm.GetPixel(250, 100).ToArgb())
        Dim Text = Host.Ink(bm, Rectangle.FromLTRB(112, 62, 209, 84))
        Assert.False(Text.IsEmpty)
        Assert.InRange(Text.Left + Text.Width / 2, 155, 165)
    End Sub

    <Fact>
    Public Sub GreyscaleAndFaxModesChangeTheFills()
        Dim t = NewTable()
        t.ColorFixed = Color.Blue
        t.ColorBlackWhite = True
        ' ColorBlackWhite turns the blue fixed fill into grey 28,28,28, and fax mode then drops
        ' the fill to white.
        Assert.Equal(Color.FromArgb(28, 28, 28).ToArgb(), Paint(AddressOf t.Draw).GetPixel(150, 20).ToArgb())
        t.OptimizedForFax = True
        Assert.Equal(Color.White.ToArgb(), Paint(AddressOf t.Draw).GetPixel(150, 20).ToArgb())
    End Sub

    <Fact>
    Public Sub HeaderBandCoversItsColumnsAndMovesTheRowsBelow()
        Dim t = NewTable()
        t.HeadColCombineHeight = 10
        t.ColorHeadColCombine = Color.Yellow
        ' The band covers columns 1 and 2 at the top. Column 0 above row 0 stays white, and x 110
        ' shows the band's left border.
        t.AddHeadColCombine(1, 2, "")
        ' A repaint draws the same.
        Paint(AddressOf t.Draw)
        Dim bm = Paint(AddressOf t.Draw)
        Assert.Equal(Color.Yellow.ToArgb(), bm.GetPixel(250, 15).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(110, 15).ToArgb())
        Assert.Equal(Color.White.ToArgb(), bm.GetPixel(50, 15).ToArgb())
        ' Row 0 starts below the band and keeps the total height.
        Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(250, 20).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(250, 35).ToArgb())
        Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(250, 110).ToArgb())
    End Sub

    <Fact>
    Public Sub AlignTextRotatesTheTextIntoTheCell()
        Dim Cell = Rectangle.FromLTRB(111, 36, 210, 110)
        For Each a In {Table.eAlignText.TopToBottom, Table.eAlignText.BottomToTop}
            Dim t = NewTable()
            ' Row 1 now spans y 35 to 109, which gives the Cell interior checked below.
            t.RowHeight(1) = 74
            t.AlignText = a
            Dim Text = Host.Ink(Paint(Sub(g) t.TextMatrix(g, 1, 1, "ABCDEF")), New Rectangle(0, 0, 330, 130))
            Assert.True(Cell.Contains(Text), a.ToString() & " " & Text.ToString())
            ' Rotated text is tall and narrow, whichever direction it runs.
            Assert.True(Text.Height > 2 * Text.Width, a.ToString() & " " & Text.ToString())
        Next
    End Sub

    <Fact>
    Public Sub SelectRowFramesTheRowInsideItsBorders()
        Dim t = NewTable()
        Dim bm = Paint(Sub(g) t.SelectRow(g, 2))
        Dim Frame = Host.Ink(bm, New Rectangle(0, 0, 330, 130))
        ' Only the frame is drawn, one pixel inside row 2's borders (10 to 310, 60 to 85).
        Assert.Equal(Rectangle.FromLTRB(11, 61, 309, 84), Frame)
        Assert.Equal(Color.Red.ToArgb(), bm.GetPixel(12, 70).ToArgb())
    End Sub

    <Fact>
    Public Sub RowHeightAndColWidthRecomputeHeightAndWidth()
        Dim t = NewTable()
        t.RowHeight(0) = 40
        t.ColWidth(2) = 50
        ' 40 + 3 * 25 = 115 and 100 + 100 + 50 = 250.
        Assert.Equal(115.0F, t.Height)
        Assert.Equal(250.0F, t.Width)
    End Sub

    <Fact>
    Public Sub ColsKeepsTheWidthsOfTheColumnsThatStay()
        Dim t = NewTable()
        ' Shrinking to 2 and growing back to 4 keeps columns 0 and 1 at 100. The new columns, set
        ' to 30 and 20, put lines at 240 and 260 and none at 310.
        t.Cols = 2
        t.Cols = 4
        t.ColWidth(2) = 30
        t.ColWidth(3) = 20
        Dim bm = Paint(AddressOf t.Draw)
        For Each x In {10, 110, 210, 240, 260}
            Assert.Equal(Color.Black.ToArgb(), bm.GetPixel(x, 60).ToArgb())
        Next
        Assert.Equal(Color.White.ToArgb(), bm.GetPixel(310, 60).ToArgb())
    End Sub

    <Fact>
    Public Sub FormattedTextWithABoldPart()
        Dim t = NewTable()
        Dim Plain = Host.Ink(Paint(Sub(g) t.fTextMatrix(g, 2, 1, "ABC DEF")), New Rectangle(0, 0, 330, 130))
        Dim Bold = Host.Ink(Paint(Sub(g) t.fTextMatrix(g, 2, 1, "ABC </BOLD/DEF/>")), New Rectangle(0, 0, 330, 130))
        Assert.True(Rectangle.FromLTRB(111, 61, 210, 85).Contains(Plain), Plain.ToString())
        Assert.True(Bold.Width > Plain.Width)
        ' The bold part widens the line, but the line stays centred in the cell near x 160.
        Assert.InRange(Bold.Left + Bold.Width / 2, 155, 165)
    End Sub
End Class

Public Class FStringTests
    <Fact>
    Public Sub BoldIsWiderAndAlignmentPlacesTheLine()
        Using bm As New Bitmap(400, 100), g As Graphics = Graphics.FromImage(bm)
            Dim f As New FString, Font As New Font("Arial", 12)
            ' Draw anchors the text at (200, 40), and TextWidth keeps the width of the last call.
            f.Draw("Sample text", g, Font, Brushes.Black, 200, 40)
            Dim Plain = f.TextWidth
            For Each a In {HorizontalAlignment.Left, HorizontalAlignment.Center, HorizontalAlignment.Right}
                g.Clear(Color.White)
                f.HorizontalAlignment = a
                ' Left is paired with Near and the others with Far, so both vertical modes are
                ' covered.
                f.VerticalAlignment = If(a = HorizontalAlignment.Left, StringAlignment.Near, StringAlignment.Far)
                f.Draw("Sample </BOLD/text/>", g, Font, Brushes.Black, 200, 40)
                Assert.True(f.TextWidth > Plain)
                Dim Text = Host.Ink(bm, New Rectangle(0, 0, 400, 100))
                ' The left edge is expected at 200 for Left, 200 - width/2 for Center and 200 -
                ' width for Right.
                Dim Start = 200 - f.TextWidth * If(a = HorizontalAlignment.Left, 0, If(a = HorizontalAlignment.Center, 0.5, 1))
                Assert.InRange(Text.Left, Start, Start + 3)
                ' Near puts the text top at the anchor's y of 40, and Far puts its bottom at or
                ' just above it.
                If a = HorizontalAlignment.Left Then Assert.InRange(Text.Top, 40, 45) Else Assert.InRange(Text.Bottom, 30, 40)
            Next
        End Using
    End Sub
End Class
