Imports System.Drawing.Printing

Public Class PrinterTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so PrinterStandIn.Install runs before every test.
    ''' </summary>
    Public Sub New()
        PrinterStandIn.Install()
    End Sub

    <Fact>
    Public Sub MarginBoundsInMmPortraitAndLandscape()
        ' A4 with 4.23 mm unprintable: Left 25 gives X 21, width 210 - 25 - 10 = 175.
        Dim p As New Print_PHYSICAL
        Dim doc As New PrintDocument
        p.SetMarginBounds(doc)
        Assert.False(p.InvalidPrinterException)
        Assert.Equal(New Rectangle(21, 6, 175, 267), p.MarginBounds)
        ' This is the full paper width, not the 175 mm between the margins.
        Assert.Equal(210.0, p.PrintWidth_PHYSICAL, 0)
        doc.DefaultPageSettings.Landscape = True
        p.SetMarginBounds(doc)
        ' In landscape the width and height swap to 267 by 175, and both offsets become 6.
        Assert.Equal(New Rectangle(6, 6, 267, 175), p.MarginBounds)
    End Sub

    <Fact>
    Public Sub Drive270RotatesAndShiftsByWidthLeftAndRightMargin()
        Dim p As New Print_PHYSICAL
        p.SetMarginBounds(New PrintDocument)
        Using bm As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bm)
            ' Drive270 changes g.Transform, which the two mapped points below reveal.
            p.Drive270(g)
            Dim pts = {New PointF(0, 0), New PointF(10, 0)}
            g.Transform.TransformPoints(pts)
            ' -175 - 21 - 10 = -206 along the rotated x axis, which points up.
            Assert.Equal(0.0F, pts(0).X, 3)
            Assert.Equal(206.0F, pts(0).Y, 3)
            ' One step of 10 along x moves 10 up the page: 206 - 10 = 196.
            Assert.Equal(196.0F, pts(1).Y, 3)
        End Using
    End Sub
End Class
