Imports System.Drawing.Printing

''' <summary>
''' The test class is its own IStructureProject and hands itself to Frame as Data_Project; xUnit
''' builds a new instance for each test, so Row, Page and other Frame state never carry from one
''' test to the next.
''' </summary>
Public Class PageFrameTests
    Implements IStructureProject

    Default Public ReadOnly Property Project(ByVal Index As Integer) As String Implements IStructureProject.Project
        Get
            Return {"Hall 3", "Roof", "Phase 2"}(Index)
        End Get
    End Property
    Public ReadOnly Property PrNr As String Implements IStructureProject.PrNr
        Get
            Return "4711"
        End Get
    End Property
    Public ReadOnly Property Adr(ByVal Index As Integer) As String Implements IStructureProject.Adr
        Get
            Return {"Main Street 1", "12345 Town"}(Index)
        End Get
    End Property

    Private ReadOnly Printer As New Print_PHYSICAL
    Private ReadOnly Frame As New PageFrame

    Public Sub New()
        ' Install must run before SetMarginBounds and Init, which measure through the printer.
        PrinterStandIn.Install()
        Printer.SetMarginBounds(New PrintDocument)
        Frame.Init(Printer, New Font("Arial", 10))
        Frame.Data_Project = Me
        Frame.LogoBitmap = New Bitmap(200, 100)
        Frame.LogoBitmap.SetResolution(96, 96)
        Using g As Graphics = Graphics.FromImage(Frame.LogoBitmap)
            g.Clear(Color.Red)
        End Using
    End Sub

    ' Rows a page, as Init works them out.
    Private ReadOnly Property RowsPage As Integer
        Get
            ' Int rounds down, so a client height of 250 with 4.5 per row gives 55 rows, the
            ' partly fitting 56th left out.
            Return CInt(Int(Frame.ClientBound.Height / Frame.HeightRow))
        End Get
    End Property

    Private Shared Function IsDark(ByVal c As Color) As Boolean
        Return c.GetBrightness() < 0.5
    End Function

    <Fact>
    Public Sub PrintsAFramedPageWithLogoAndRows()
        Dim doc As PrintDocument = Printer.PrintDocument
        Dim Dpi As Single, RowAfter As Integer, X As Single
        ' The page's Graphics exists only inside the handler, so its dpi, Row and Current.X are
        ' copied out for the asserts.
        AddHandler doc.PrintPage, Sub(s, e)
                                      Frame.Page = 1
                                      Frame.Draw(e.Graphics, "1", "7")
                                      Frame.OutTextRow(e.Graphics, "First row")
                                      Frame.OutTextRowf(e.Graphics, "Second </BOLD/row/>")
                                      Dpi = e.Graphics.DpiX
                                      RowAfter = Frame.Row
                                      X = Frame.Current.X
                                  End Sub
        ' PreviewPrintController renders each page into an image instead of sending it to a
        ' printer, and GetPreviewPageInfo returns those images.
        doc.PrintController = New PreviewPrintController
        doc.Print()
        Dim info = CType(doc.PrintController, PreviewPrintController).GetPreviewPageInfo()
        Assert.Equal(1, info.Length)
        Dim page As Bitmap = CType(info(0).Image, Bitmap)
        ' The frame lines lie on MarginBounds (mm), the header line 20 mm below its top.
        Dim m = Printer.MarginBounds
        ' Px turns millimetres into pixels at the page's dpi: at 600 dpi, 10 mm gives 10 * 600 /
        ' 25.4 = 236.2, so 236.
        Dim Px = Function(mm As Single) CInt(mm * Dpi / 25.4)
        Dim Mid = Px(m.Top + m.Height / 2.0F)
        ' A line may land one pixel either side of the rounded position, so three neighbours are
        ' tried.
        Assert.True({-1, 0, 1}.Any(Function(d) IsDark(page.GetPixel(Px(m.Left) + d, Mid))))
        Assert.True({-1, 0, 1}.Any(Function(d) IsDark(page.GetPixel(Px(m.Right) + d, Mid))))
        Assert.True({-1, 0, 1}.Any(Function(d) IsDark(page.GetPixel(Px(m.Left + 100), Px(m.Top + 20) + d))))
        Assert.False(IsDark(page.GetPixel(Px(m.Left + 100), Mid)))
        ' The logo is drawn and both rows were written.
        Dim Red = 0
        ' Every second pixel in each direction is sampled, a quarter of the page; more than 20 red
        ' samples show the logo was drawn.
        For y = 0 To page.Height - 1 Step 2
            For x = 0 To page.Width - 1 Step 2
                If page.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then Red += 1
            Next
        Next
        Assert.True(Red > 20)
        ' The two rows written leave Row at 3, and writing moved Current.X into the client area.
        Assert.Equal(3, RowAfter)
        Assert.True(X > Frame.ClientBound.Left)
    End Sub

    <Fact>
    Public Sub PageDrawsOnlyItsRowsAndCountsTheOthers()
        Using bm As New Bitmap(100, 100), g As Graphics = Graphics.FromImage(bm)
            Frame.Page = 2
            For i = 1 To RowsPage
                Frame.OutTextRow(g, "not on this page")
            Next
            ' Rows 1 to RowsPage belong to page 1, so on page 2 they are counted but not drawn,
            ' and Current.X is 0.
            Assert.Equal(0.0F, Frame.Current.X)
            Assert.Equal(RowsPage + 1, Frame.Row)
            Frame.OutTextRow(g, "first row of page 2")
            Assert.True(Frame.Current.X > Frame.ClientBound.Left)
            Assert.Equal(RowsPage + 2, Frame.Row)
        End Using
    End Sub

    <Fact>
    Public Sub InitReportsWhatKeepsItFromMeasuring()
        ' SetMarginBounds leaves no document when the printer is invalid.
        Assert.ThrowsAny(Of Exception)(Sub() Frame.Init(New Print_PHYSICAL))
    End Sub

    <Fact>
    Public Sub RowRulesAcrossPages()
        Dim rp = RowsPage
        ' Page 1 holds rows 1 to rp, page 2 rows rp + 1 to 2 * rp.
        Assert.Equal(1, Frame.PageOfRow(rp))
        Assert.Equal(2, Frame.PageOfRow(rp + 1))
        Assert.Equal(2, Frame.PageOfRow(2 * rp))
        Frame.Row = rp - 5
        ' The distance is the page's last row minus Row: rp - (rp - 5) = 5, and 2 * rp - (rp + 1)
        ' = rp - 1.
        Assert.Equal(5, Frame.RowDistanceToPageEnd())
        Frame.Row = rp + 1
        Assert.Equal(rp - 1, Frame.RowDistanceToPageEnd())
        ' No blank line at the top of a page, one elsewhere.
        Frame.OutTextRow()
        Assert.Equal(rp + 1, Frame.Row)
        Frame.Row = 5
        Frame.OutTextRow(2)
        Assert.Equal(7, Frame.Row)
        ' NewPage goes to the first row of the next page.
        Frame.NewPage()
        Assert.Equal(rp + 1, Frame.Row)
        Frame.NewPage()
        Assert.Equal(2 * rp + 1, Frame.Row)
    End Sub

    <Fact>
    Public Sub CurrentAndSetRowAtCurrentYWorkWithinThePage()
        Dim rp = RowsPage
        Frame.Row = rp + 1
        ' The Y of a page's first row is ClientBound.Top plus one row height, compared to 3
        ' decimal places.
        Assert.Equal(Frame.ClientBound.Top + Frame.HeightRow, Frame.Current.Y, 3)
        Frame.Row = rp + 5
        ' A y of 2.5 rows below the top maps to row 3 of page 2, that is rp + 3; a y of 0 maps to
        ' the page's first row, which is row 1 on page 1.
        Frame.SetRowAtCurrentY(Frame.ClientBound.Top + 2.5 * Frame.HeightRow)
        Assert.Equal(rp + 3, Frame.Row)
        Frame.SetRowAtCurrentY(0)
        Assert.Equal(rp + 1, Frame.Row)
        Frame.Row = rp
        Frame.SetRowAtCurrentY(0)
        Assert.Equal(1, Frame.Row)
    End Sub

    <Fact>
    Public Sub ColorBlackWhiteGreysTheLogo()
        Frame.ColorBlackWhite = True
        Using bm As New Bitmap(1000, 1000), g As Graphics = Graphics.FromImage(bm)
            bm.SetResolution(96, 96)
            g.Clear(Color.White)
            Frame.Draw(g)
            Dim Seen As New HashSet(Of Integer)
            For y = 0 To 999 Step 2
                For x = 0 To 999 Step 2
                    Seen.Add(bm.GetPixel(x, y).ToArgb())
                Next
            Next
            Assert.DoesNotContain(Color.Red.ToArgb(), Seen)
            ' With ColorBlackWhite set, the red logo must come out grey, and pure red must appear
            ' nowhere.
            Assert.Contains(Color.FromArgb(76, 76, 76).ToArgb(), Seen)
        End Using
    End Sub
End Class
