''' <summary>
''' A short example of SellaVia's parts on one form: numeric fields, headings and lines, a text box
''' menu, formatted text, settings with a recent-files menu, and a printed page.
''' </summary>
Module Program
    Sub Main()
        ' Under Mono the printer's measurement Graphics comes from the stand-in in stubs/.
        PrinterStandIn.Install()
        Application.EnableVisualStyles()
        ' Settings are loaded before MainForm is built and saved again in its OnFormClosed, so
        ' they bracket the form's whole life; Application.Run returns only after that form has
        ' closed.
        Setting.Load()
        Application.Run(New MainForm)
    End Sub
End Module

''' <summary>The example's project, as PageFrame writes it into the page's header and footer.</summary>
Public Class ExampleProject
    Implements IStructureProject

    ''' <summary>
    ''' Only indexes 0 to 2 exist; any other index makes the array access throw
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Project(ByVal Index As Integer) As String Implements IStructureProject.Project
        Get
            Return {"Warehouse extension", "Hall 3, roof beams", "Phase 2"}(Index)
        End Get
    End Property
    Public ReadOnly Property PrNr() As String Implements IStructureProject.PrNr
        Get
            Return "2026-117"
        End Get
    End Property
    ''' <summary>
    ''' Only indexes 0 and 1 exist, matching the two address lines the interface describes.
    ''' </summary>
    Public ReadOnly Property Adr(ByVal Index As Integer) As String Implements IStructureProject.Adr
        Get
            Return {"Builder Ltd., Harbour Road 4", "12345 Sampletown"}(Index)
        End Get
    End Property
End Class

Public Class MainForm
    Inherits Form

    Private ReadOnly Amount As New NumEdit With {.RangeOfValue = NumEdit.RangeValue.Num_Integer, .Min = 1, .Max = 100, .Text = "10"}
    Private ReadOnly Factor As New NumComboBox With {.RangeOfValue = NumEdit.RangeValue.Num_Real, .Min = 0, .Max = 10, .Text = "1.5"}
    Private ReadOnly Status As New VisualStatus
    Private ReadOnly Notes As New TextBox With {.ContextMenu = New MsdnMag.TextBoxContextMenu, .Text = "Right-click for the menu"}
    Private ReadOnly Report As New RichTextBox
    ''' <summary>
    ''' Assigned in the constructor rather than here because it needs FileMenu and its Open item,
    ''' which exist only once the menu is built.
    ''' </summary>
    Private ReadOnly Recent As RecentFile_List
    Private ReadOnly LastFile As New Label With {.AutoSize = True}

    Public Sub New()
        Text = "SellaVia example"
        ClientSize = New Size(520, 420)
        Dim FileMenu As New MenuItem("&File")
        Dim OpenItem As MenuItem = FileMenu.MenuItems.Add("&Open...", AddressOf OpenFile)
        FileMenu.MenuItems.Add("Print pre&view...", AddressOf PrintPreview)
        ' Call lets a statement begin with a New expression; the list dialog is modal and owned by
        ' this form.
        FileMenu.MenuItems.Add("&Linked assemblies...", Sub() Call New frmLinkedAssemblies().ShowDialog(Me))
        FileMenu.MenuItems.Add("-")
        FileMenu.MenuItems.Add("E&xit", Sub() Close())
        Menu = New MainMenu({FileMenu})
        Recent = New RecentFile_List(FileMenu, OpenItem, 4)
        ' The handler only shows the chosen file name in LastFile; no file is opened.
        AddHandler Recent.Click, Sub(f) LastFile.Text = "Recent file: " & f

        Controls.Add(New ColorBar With {.Bounds = New Rectangle(0, 0, 520, 24)})
        Controls.Add(New CommentLine With {.Text = "Values", .Bounds = New Rectangle(10, 34, 500, 20)})
        Controls.Add(New Label With {.Text = "Amount (1 to 100):", .Bounds = New Rectangle(10, 64, 120, 20)})
        Amount.Bounds = New Rectangle(140, 62, 100, 20)
        Controls.Add(New Label With {.Text = "Factor (0 to 10):", .Bounds = New Rectangle(260, 64, 110, 20)})
        Factor.Bounds = New Rectangle(380, 62, 100, 20)
        Status.Location = New Point(490, 64)
        Controls.AddRange({Amount, Factor, Status})
        ' Both fields report through the one status icon, so it shows the outcome for whichever
        ' field was validated last.
        For Each Field As Control In {Amount, Factor}
            AddHandler Field.Validated, AddressOf ShowStatus
        Next
        Controls.Add(New Line3D With {.Bounds = New Rectangle(10, 92, 500, 10)})
        Controls.Add(New CommentLine With {.Text = "Notes", .Bounds = New Rectangle(10, 106, 500, 20)})
        Notes.Bounds = New Rectangle(10, 134, 500, 20)
        Report.Bounds = New Rectangle(10, 164, 500, 200)
        LastFile.Location = New Point(10, 374)
        Controls.AddRange({Notes, Report, LastFile})

        ' VB string literals have no escapes, so \t and [2] reach fOutText as the characters
        ' typed.
        Dim Out As New RTFText With {.RTFBox = Report}
        Out.fOutText("</BOLD/SellaVia/> writes formatted text:")
        Out.fOutText("Amount\t[2]= 2*3+1 gives 7 when the field is left")
        Out.fOutText("Styles: </UNL/underlined/>, </ITA/italic/>, </STO/struck out/>")
    End Sub

    ' The status shows whether the field just left was in range.
    Private Sub ShowStatus(ByVal sender As Object, ByVal e As EventArgs)
        ' The CType to NumComboBox would throw for any other sender; only Amount and Factor are
        ' wired to this handler.
        Dim InRange As Boolean = If(TypeOf sender Is NumEdit, CType(sender, NumEdit).NotError, CType(sender, NumComboBox).NotError)
        Status.Status = If(InRange, VisualStatus.eVisualStatus.OK, VisualStatus.eVisualStatus.IsError)
    End Sub

    Private Sub OpenFile(ByVal sender As Object, ByVal e As EventArgs)
        Using Dialog As New OpenFileDialog
            ' A cancelled dialog adds nothing to the recent-files list.
            If Dialog.ShowDialog(Me) = DialogResult.OK Then Recent.Add(Dialog.FileName)
        End Using
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Both saves run before the base class raises FormClosed to any handlers.
        Recent.Save()
        Setting.Save()
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub PrintPreview(ByVal sender As Object, ByVal e As EventArgs)
        ' SetMarginBounds must come before Frame.Init, which measures through the printer; Init on
        ' a Print_PHYSICAL without it throws, as PageFrameTests checks.
        Dim Printer As New Print_PHYSICAL
        Printer.SetMarginBounds(New PrintDocument)
        Dim Frame As New PageFrame With {.Data_Project = New ExampleProject, .FileName = "example.sv", .LogoBitmap = New Bitmap(160, 60)}
        Frame.LogoBitmap.SetResolution(96, 96)
        ' The logo is painted once, before printing starts; the Using block disposes the bitmap's
        ' Graphics but not the bitmap, which Frame still draws.
        Using g As Graphics = Graphics.FromImage(Frame.LogoBitmap)
            g.Clear(Color.SteelBlue)
            g.DrawString("SellaVia", New Font("Arial", 20, FontStyle.Bold), Brushes.White, 10, 12)
        End Using
        Frame.Init(Printer, New Font("Arial", 10))
        ' The handler sets Page to 1 and never sets HasMorePages, which defaults to False, so the
        ' document prints exactly one page.
        AddHandler Printer.PrintDocument.PrintPage,
            Sub(s As Object, p As PrintPageEventArgs)
                Frame.Page = 1
                Frame.Draw(p.Graphics, "1", "4.2")
                ' Amount and Factor are read when the preview renders the page, so it shows the
                ' fields' values at the time the dialog opens.
                Frame.OutTextRow(p.Graphics, "Amount: " & Amount.Value)
                Frame.OutTextRowf(p.Graphics, "Factor: </BOLD/" & Factor.Value & "/>")
                ' Without a Graphics this only advances the row, adding a blank line except at the
                ' top of a page.
                Frame.OutTextRow()
                Dim Grid As New Table
                ' The table starts 5 units below the current row and spans the client area's full
                ' width.
                Grid.Init(Frame.ClientBound.Left, Frame.Current.Y + 5, Frame.ClientBound.Width, 40, 3, 4)
                Grid.AddHeadColCombine(1, 2, "Loads")
                Grid.Draw(p.Graphics)
                Grid.TextMatrix(p.Graphics, 0, 0, "Beam")
                Grid.TextMatrix(p.Graphics, 0, 1, "Dead")
                Grid.TextMatrix(p.Graphics, 0, 2, "Live")
                Grid.fTextMatrix(p.Graphics, 1, 0, "B1")
                Grid.fTextMatrix(p.Graphics, 1, 1, "</BOLD/2,5/> kN")
                Grid.TextMatrix(p.Graphics, 1, 2, "1,0 kN")
            End Sub
        Using Dialog As New PrintPreviewDialog With {.Document = Printer.PrintDocument, .Width = 700, .Height = 900}
            Dialog.ShowDialog(Me)
        End Using
    End Sub
End Class
