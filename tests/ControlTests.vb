''' <summary>
''' Checks the drawing controls by hosting each on a shown Host form and reading back the pixels on
''' screen. Snapshot refreshes the control, pumps pending messages and copies its client area from
''' the screen, so it works only after Host has shown the form and also picks up anything lying on
''' top. Layout is checked through child controls and their bounds, colour through single pixels at
''' chosen points. Disposing each Host at the end of its Using block disposes its form.
''' </summary>
Public Class ControlTests
    ' What the screen shows of the control, children and parent included.
    Private Shared Function Snapshot(ByVal c As Control) As Bitmap
        c.Refresh()
        ' Without Refresh and DoEvents the pending paint might not have reached the screen, and
        ' the copy would hold older pixels.
        Application.DoEvents()
        Dim r As Rectangle = c.RectangleToScreen(c.ClientRectangle)
        Dim bm As New Bitmap(r.Width, r.Height)
        Using g As Graphics = Graphics.FromImage(bm)
            g.CopyFromScreen(r.Location, Point.Empty, r.Size)
        End Using
        Return bm
    End Function

    <Fact>
    Public Sub CommentLineLaysTheLineOutBesideItsText()
        Dim c As New CommentLine With {.Width = 300, .Color1 = Color.Red, .Color2 = Color.Blue, .ForeColor = Color.Green}
        Using h As New Host(c)
            c.Text = "A longer heading"
            c.Font = New Font("Arial", 12)
            Dim Label = c.Controls.OfType(Of Label).Single()
            Dim Line = c.Controls.OfType(Of Line3D).Single()
            Assert.Equal("A longer heading", Label.Text)
            Assert.Equal(Color.Green, Label.ForeColor)
            Assert.Equal(c.Height, Label.Height)
            ' The line starts 10 units right of the label and ends at 295, 5 short of the
            ' control's width of 300.
            Assert.Equal(Label.Right + 10, Line.Left)
            Assert.Equal(295, Line.Right)
            Dim bm = Snapshot(c)
            ' Reds lists the x positions on the row just under the line's top that are exactly
            ' red; the first is expected one pixel inside the line's left edge.
            Dim Reds = Enumerable.Range(0, 300).Where(Function(x) bm.GetPixel(x, Line.Top + 1).ToArgb() = Color.Red.ToArgb()).ToList()
            Assert.Equal(Line.Left + 1, Reds.First())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(Line.Left + 50, Line.Top + 2).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub Line3DDrawsTwoLinesAndKeepsItsHeight()
        Dim l As New Line3D With {.Width = 100, .Color1 = Color.Red, .Color2 = Color.Blue}
        Using h As New Host(l)
            l.Height = 40
            Assert.Equal(10, l.Height)
            Dim bm = Snapshot(l)
            Assert.Equal(Color.Red.ToArgb(), bm.GetPixel(50, 1).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(50, 2).ToArgb())
            Assert.NotEqual(Color.Red.ToArgb(), bm.GetPixel(50, 5).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub ColorBarRunsFromColor1DownToColor2()
        Dim b As New ColorBar With {.Size = New Size(50, 40), .Color1 = Color.Black, .Color2 = Color.White}
        Using h As New Host(b)
            Dim bm = Snapshot(b)
            ' Level is the red channel at x 25; the bar is expected near black at row 0, near
            ' white by row 19 and brighter at each of rows 5, 10 and 15.
            Dim Level = Function(y As Integer) bm.GetPixel(25, y).R
            Assert.True(Level(0) < 20)
            Assert.True(Level(19) > 230)
            Assert.True(Level(5) < Level(10) And Level(10) < Level(15))
        End Using
    End Sub

    Private Class Painted
        Inherits TransparencyControl
        Protected Overrides Sub DoPaint(ByVal g As Graphics)
            g.FillRectangle(Brushes.Red, 0, 0, 20, 40)
        End Sub
    End Class

    <Fact>
    Public Sub TransparencyControlLetsUnpaintedPixelsShowThrough()
        Dim t As New Painted With {.Bounds = New Rectangle(10, 10, 40, 40)}
        Using h As New Host(t)
            h.Form.BackColor = Color.Blue
            h.Form.ClientSize = New Size(100, 100)
            Dim bm = Snapshot(h.Form)
            ' The control sits at (10, 10), so its painted strip covers form x 10 to 29; x 25 is
            ' inside it, and x 40 is inside the control but unpainted.
            Assert.Equal(Color.Red.ToArgb(), bm.GetPixel(25, 30).ToArgb())
            Assert.Equal(Color.Blue.ToArgb(), bm.GetPixel(40, 30).ToArgb())
        End Using
    End Sub

    <Fact>
    Public Sub VisualStatusPaintsTheImageOfItsStatusAt16x16()
        Dim v As New VisualStatus
        Using h As New Host(v)
            v.Size = New Size(40, 30)
            Assert.Equal(New Size(16, 16), v.Size)
            Dim Seen As New HashSet(Of Integer)
            For Each s As VisualStatus.eVisualStatus In [Enum].GetValues(GetType(VisualStatus.eVisualStatus))
                v.Status = s
                ' Each status's centre pixel is collected; five distinct colours, none of them the
                ' form's background, are expected.
                Seen.Add(Snapshot(v).GetPixel(8, 8).ToArgb())
            Next
            Assert.Equal(5, Seen.Count)
            Assert.DoesNotContain(h.Form.BackColor.ToArgb(), Seen)
            ' A new status repaints the control by itself.
            Dim Painted As Integer
            AddHandler v.Paint, Sub() Painted += 1
            v.Status = VisualStatus.eVisualStatus.IsError
            ' DoEvents lets the queued repaint run so the Paint handler can count it.
            Application.DoEvents()
            Assert.True(Painted > 0)
        End Using
    End Sub

    <Fact>
    Public Sub LinkedAssembliesListsTheLibrarysReferences()
        Using f As New frmLinkedAssemblies
            f.Show()
            Application.DoEvents()
            Dim List = f.Controls.OfType(Of ListView).Single()
            Dim Forms = List.Items.Cast(Of ListViewItem).Single(Function(i) i.Text = "System.Windows.Forms")
            Assert.Equal("4.0.0.0", Forms.SubItems(1).Text)
            Assert.EndsWith("System.Windows.Forms.dll", Forms.SubItems(2).Text)
            Assert.Contains(List.Items.Cast(Of ListViewItem), Function(i) i.Text = "Microsoft.VisualBasic")
            Assert.StartsWith("Linked Assemblies by ", f.Text)
        End Using
    End Sub
End Class
