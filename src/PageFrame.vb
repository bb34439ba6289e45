' Lays out printed pages in millimetres: a framed header with logo, project and position cells, a
' footer with address and date, and a client area between them where text is written one row at a
' time. Init needs a Print_PHYSICAL whose MarginBounds are already set, because it derives the
' client rectangle from them and gets the row height and rows per page by measuring the current
' font on the printer's measurement graphics. Row numbers are 1-based and run across the whole
' document. Setting Page picks the window of rows that the OutTextRow overloads actually draw,
' while rows outside it only move the counter forward. This lets the same output sequence be
' replayed once per page, and Draw paints the frame around it, rotating it through Drive270 for
' landscape.
Option Strict Off
Option Explicit On

Imports System.Drawing.Imaging
Public Class PageFrame

    ''' <summary>
    ''' Must be assigned before Draw runs with the frame visible, because Draw reads its pixel size
    ''' and resolution to size the header logo.
    ''' </summary>
    Private _LogoBitmap As System.Drawing.Bitmap

    ''' <summary>
    ''' All offsets and sizes are in millimetres, since Init and Draw switch the Graphics to
    ''' GraphicsUnit.Millimeter; this value is also reused as the footer height and as the default
    ''' font size.
    ''' </summary>
    Private Const _Offset_LeftRight As Single = 10
    Private Const _Offset_TopBottom As Single = 3

    ''' <summary>
    ''' Header column widths: the logo cell, the project cell (recomputed in Draw from the margin
    ''' width, so 75 is only a start value), the position column (split into halves) and the footer
    ''' date cell.
    ''' </summary>
    Private _Logo_Width As Single = 55
    Private _BV_Width As Single = 75
    Private _Pos_Width As Single = 50
    Private _Date_Width As Single = 25

    Private _Header_Height As Single = 20
    Private _Footer_Height As Single = _Offset_LeftRight
    ''' <summary>
    ''' Stays empty until Init has run; every row position is measured from its Top.
    ''' </summary>
    Private _ClientBounds As New System.Drawing.RectangleF

    Private _Printer As Print_PHYSICAL
    Private _Project_Heading As String = "Bauvorhaben"
    Private _ProNr_Heading As String = "ProNr."
    Private _Side_Heading As String = "Seite"
    Private _Pos_Heading As String = "Pos."
    Private _Date_Heading As String = "Datum"
    Private _FileName As String = ""
    Private _addInfo As String = String.Empty
    Private _TextDALNONO_LANLADEX As String = String.Empty
    Private Const _Copyright As String = "     © Example Fixing Systems, Sampletown"
    Private _Project As IStructureProject

    Private _Visible As Boolean = True

    ''' <summary>
    ''' _Row is the global row counter, and _StartRow/_EndRow are the row window of the current
    ''' page, set through Page.
    ''' </summary>
    Private _Page As Integer
    Private _MaxPage As Integer
    Private _HeightRow As Single
    Private _RowsPage As Integer
    Private _Row As Integer
    Private _StartRow As Integer
    Private _EndRow As Integer
    ''' <summary>
    ''' Default 10 pt Arial, replaced by the Init overloads that take a font or by the Font
    ''' property; Init must run again after a change so the row height matches.
    ''' </summary>
    Private _Font As New Font("Arial", _Offset_LeftRight)
    Private _fString As New FString
    ''' <summary>
    ''' X is updated to the end of the last drawn text; Y is recomputed by the Current getter.
    ''' </summary>
    Private _Current As New PointF
    Private _ptf As New PointF(0, 0)
    Private _strfmt As StringFormat = StringFormat.GenericTypographic

#Region "ColorBlackWhite Properties"
    Private _ColorBlackWhite As Boolean = False
    Private _ColorMatrix As New ColorMatrix

    Public Property ColorBlackWhite() As Boolean
        Get
            Return _ColorBlackWhite
        End Get
        Set(ByVal value As Boolean)
            If _ColorBlackWhite <> value Then
                _ColorBlackWhite = value

                ' Grayscale matrix: each output R, G and B becomes 0.3R + 0.59G + 0.11B and alpha
                ' is kept, so the logo prints in gray; the default ColorMatrix is the identity and
                ' leaves colours unchanged.
                If value _
                  Then _ColorMatrix = New ColorMatrix(New Single()() _
                    {New Single() {0.3F, 0.3F, 0.3F, 0, 0}, _
                     New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
                     New Single() {0.11F, 0.11F, 0.11F, 0, 0}, _
                     New Single() {0, 0, 0, 1, 0}, _
                     New Single() {0, 0, 0, 0, 1}}) _
                  Else _ColorMatrix = New ColorMatrix
            End If
        End Set
    End Property

#End Region

    Public ReadOnly Property ClientBound() As System.Drawing.RectangleF
        Get
            Return _ClientBounds
        End Get
    End Property

    Public Property LogoBitmap() As System.Drawing.Bitmap
        Get
            Return _LogoBitmap
        End Get
        Set(ByVal value As System.Drawing.Bitmap)
            _LogoBitmap = value
        End Set
    End Property

    Public Property Data_Project() As IStructureProject
        Get
            Return _Project
        End Get
        Set(ByVal Value As IStructureProject)
            _Project = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property

    Public Property Page() As Integer
        Get
            Page = _Page
        End Get
        Set(ByVal Value As Integer)
            ' With 40 rows per page, Page = 2 gives the window 41..80 and resets _Row to 1, so the
            ' caller's output must advance the counter into the window before anything is drawn.
            ' If _RowsPage is still 0 (no Init), the window is empty.
            _Page = Value
            _StartRow = (_Page - 1) * _RowsPage + 1
            _EndRow = _Page * _RowsPage
            _Row = 1
        End Set
    End Property
    ''' <summary>
    ''' Ceiling division of Row by rows per page: with 40 per page, row 80 gives 80\40 = 2 with no
    ''' remainder, so page 2, and row 81 gives 2 with remainder, so page 3. It fails with division
    ''' by zero before Init.
    ''' </summary>
    Default ReadOnly Property PageOfRow(ByVal Row As Integer) As Integer
        Get
            PageOfRow = Row \ _RowsPage
            If Row / _RowsPage - PageOfRow > 0 Then PageOfRow = PageOfRow + 1
        End Get
    End Property
    Public Property AddInfo() As String
        Get
            Return _addInfo
        End Get
        Set(ByVal value As String)
            _addInfo = value
        End Set
    End Property
    Public Property Row() As Integer
        Get
            Return _Row
        End Get
        Set(ByVal Value As Integer)
            _Row = Value
        End Set
    End Property
    Public ReadOnly Property HeightRow() As Single
        Get
            HeightRow = _HeightRow
        End Get
    End Property

    Public Property Font() As System.Drawing.Font
        Get
            Font = _Font
        End Get
        Set(ByVal Value As System.Drawing.Font)
            _Font = Value
        End Set
    End Property
    Public ReadOnly Property Current() As System.Drawing.PointF
        Get
            ' Uses the row's 1-based position inside its page, so with 40 per page row 41 gives
            ' Top + 1 × height. That is one row below where OutTextRow draws row 41, which is at
            ' Top.
            _Current.Y = _ClientBounds.Top + (_Row - ((_Row - 1) \ _RowsPage) * _RowsPage) * _HeightRow
            Return _Current
        End Get
    End Property

    Public Property TextDALNONO_LANLADEX() As String
        Get
            TextDALNONO_LANLADEX = _TextDALNONO_LANLADEX
        End Get
        Set(ByVal Value As String)
            _TextDALNONO_LANLADEX = Value
        End Set
    End Property

    Public Property Project_Heading() As String
        Get
            Project_Heading = _Project_Heading
        End Get
        Set(ByVal Value As String)
            _Project_Heading = Value
        End Set
    End Property

    Public Property ProNr_Heading() As String
        Get
            ProNr_Heading = _ProNr_Heading
        End Get
        Set(ByVal Value As String)
            _ProNr_Heading = Value
        End Set
    End Property

    Public Property Side_Heading() As String
        Get
            Side_Heading = _Side_Heading
        End Get
        Set(ByVal Value As String)
            _Side_Heading = Value
        End Set
    End Property

    Public Property Pos_Heading() As String
        Get
            Pos_Heading = _Pos_Heading
        End Get
        Set(ByVal Value As String)
            _Pos_Heading = Value
        End Set
    End Property

    Public Property Date_Heading() As String
        Get
            Date_Heading = _Date_Heading
        End Get
        Set(ByVal Value As String)
            _Date_Heading = Value
        End Set
    End Property

    Sub New()
        ' Needed so that the widths measured for _Current.X include trailing spaces, which lets
        ' text placed at Current.X keep the spacing.
        _strfmt.FormatFlags = StringFormatFlags.MeasureTrailingSpaces
    End Sub

    ''' <summary>
    ''' Reuses the printer from an earlier Init call, so it needs that call to have happened first.
    ''' </summary>
    Public Sub Init(ByVal MainFont As Font)
        _Font = MainFont
        Init(_Printer)
    End Sub
    Public Sub Init(ByVal Printer As Print_PHYSICAL, ByVal MainFont As Font)
        _Font = MainFont
        Init(Printer)
    End Sub

    ''' <summary>
    ''' Example: MarginBounds 21, 10, 175 × 267 gives a client X of 31 and a width of 155. The
    ''' height is 267 - 20 - 10 - 6 = 231; with a measured row height of 4.5 that makes Int(51.3) =
    ''' 51 rows per page.
    ''' </summary>
    Public Sub Init(ByVal Printer As Print_PHYSICAL)

        Dim g As Graphics
        Dim rf As SizeF

        _Printer = Printer

        'im Client ist Platz für die Beschriftung
        With _Printer.MarginBounds
            _ClientBounds.X = .Left + _Offset_LeftRight
            _ClientBounds.Y = .Top + _Header_Height + _Offset_TopBottom
            _ClientBounds.Width = .Width - 2 * _Offset_LeftRight
            _ClientBounds.Height = .Height - _Header_Height - _Footer_Height - 2 * _Offset_TopBottom
        End With
        ' A failure goes on to the caller; _HeightRow and _RowsPage then keep their previous
        ' values, which are 0 before the first successful call.
        g = _Printer.PrintDocument.PrinterSettings.CreateMeasurementGraphics
        ' Measures in millimetres so the row height matches the units Draw and the client
        ' rectangle use.
        g.PageUnit = GraphicsUnit.Millimeter
        g.PageScale = 1
        rf = g.MeasureString("ABC", _Font)
        g.Dispose()

        _HeightRow = rf.Height

        _RowsPage = Int(_ClientBounds.Height / _HeightRow)

    End Sub

    Private Function IsPage() As Boolean
        ' True only while the global row counter lies inside the current page's window; the
        ' drawing overloads skip output otherwise but still count rows.
        IsPage = ((_Row >= _StartRow) And (_Row <= _EndRow))
    End Function

    ''' <summary>
    ''' Rows left until the last row of the current row's page: with 40 per page, row 45 is on page
    ''' 2, giving 80 - 45 = 35, and row 80 gives 0.
    ''' </summary>
    Public Function RowDistanceToPageEnd() As Integer
        Dim PageOfRow As Integer = Int(_Row / _RowsPage)
        If _Row / _RowsPage - PageOfRow > 0 Then PageOfRow = PageOfRow + 1
        RowDistanceToPageEnd = PageOfRow * _RowsPage - _Row
    End Function

    ''' <summary>
    ''' Advances one row unless the current row is the first row of its page, so line feeds never
    ''' leave blank lines at a page top. With 40 per page, row 41 stays 41, row 45 becomes 46, and
    ''' row 40 becomes 41.
    ''' </summary>
    Public Sub OutTextRow()
        Dim PageOfRow As Integer = Int(_Row / _RowsPage)
        If _Row / _RowsPage - PageOfRow > 0 Then PageOfRow = PageOfRow + 1
        If _Row - _RowsPage * (PageOfRow - 1) > 1 Then _Row = _Row + 1
    End Sub

    ''' <summary>
    ''' An nLF of 0 or less does nothing; because each step skips at a page's first row, the whole
    ''' call does nothing there.
    ''' </summary>
    Public Sub OutTextRow(ByVal nLF As Integer)
        Dim i As Integer
        For i = 1 To nLF
            OutTextRow()
        Next i
    End Sub

    Public Sub OutTextRow(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean)

        If IsPage() Then
            ' The vertical position is relative to the page window, so row 41 on page 2 is drawn
            ' at the client top. This overload always starts at the left edge.
            g.DrawString(Text, _Font, Brushes.Black, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
            _Current.X = _ClientBounds.Left + g.MeasureString(Text, _Font, _ptf, _strfmt).Width
        End If
        If CrLf Then _Row = _Row + 1

    End Sub

    Public Sub OutTextRow(ByVal g As Graphics, ByVal Text As String)
        OutTextRow(g, Text, True)
    End Sub

    Public Sub OutTextRow(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String)
        OutTextRow(g, x, Row, Text, True)
    End Sub
    ''' <summary>
    ''' The Row argument only sets the vertical position; whether anything is drawn, and which
    ''' counter is advanced, both depend on _Row.
    ''' </summary>
    Public Sub OutTextRow(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String, ByVal CrLf As Boolean)

        If IsPage() Then
            g.DrawString(Text, _Font, Brushes.Black, x, _ClientBounds.Top + (Row - _StartRow) * _HeightRow)
            _Current.X = x + g.MeasureString(Text, _Font, _ptf, _strfmt).Width
        End If
        If CrLf Then _Row = _Row + 1


    End Sub

    Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean)

        If IsPage() Then
            ' Same as the plain-text overload, but drawn through _fString, and the end X is taken
            ' from its TextWidth after Draw.
            _fString.Draw(Text, g, _Font, Brushes.Black, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
            _Current.X = _ClientBounds.Left + _fString.TextWidth
        End If
        If CrLf Then _Row = _Row + 1

    End Sub
    Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String)
        OutTextRowf(g, Text, True)
    End Sub

    ''' <summary>
    ''' Moves the counter to the first row after its current page: with 40 per page, rows 45 and 80
    ''' both become 81.
    ''' </summary>
    Public Sub NewPage()
        Dim PageOfRow As Integer = Int(_Row / _RowsPage)
        If _Row / _RowsPage - PageOfRow > 0 Then PageOfRow = PageOfRow + 1
        _Row = PageOfRow * _RowsPage + 1

        _Current.Y = _ClientBounds.Top
    End Sub

    ''' <summary>
    ''' Draws the frame in millimetres using the printer's MarginBounds: a scaled logo, grid lines,
    ''' header and footer cells each clipped to its box, and then vertical text beside the left
    ''' margin. Side and Position fill the page and position cells, and Data_Project must be set
    ''' because its values fill the project and address cells.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics, Optional ByVal Side As String = "", Optional ByVal Position As String = "")

        If _Visible Then

            Dim rf As RectangleF
            Dim ptf1 As PointF
            Dim ptf2 As PointF

            Dim Pen1 As New Pen(Color.Black, 0.2)
            Dim Font1 As New Font("Arial", 8)
            g.PageUnit = GraphicsUnit.Millimeter
            g.PageScale = 1
            Dim xState As System.Drawing.Drawing2D.GraphicsState
            xState = g.Save()
            ' In landscape the whole frame is drawn in the rotated coordinate system that Drive270
            ' sets up; the saved state is restored after the frame.
            If _Printer.PrintDocument.DefaultPageSettings.Landscape Then
                _Printer.Drive270(g)
            End If

            With _Printer.MarginBounds

                'Logo
                Dim bounds As Rectangle
                Dim imageX As Single
                Dim imageY As Single

                Dim textSize As SizeF
                ' Pixels divided by DPI times 25.4 gives millimetres: 600 px at 300 dpi is 50.8
                ' mm.
                imageX = CSng(((_LogoBitmap.Width / _LogoBitmap.HorizontalResolution) * 25.4))
                imageY = CSng(((_LogoBitmap.Height / _LogoBitmap.VerticalResolution) * 25.4))

                ' Fits the logo 1 mm inside its cell and keeps the aspect ratio; it scales up as
                ' well as down. A 50.8 × 12.7 mm logo gets min(54/50.8, 19/12.7) ≈ 1.063, which
                ' makes it about 54 × 13.5 mm.
                Dim resizeF As Single = Math.Min(((_Logo_Width - 1.0F) / imageX), ((_Header_Height - 1.0F) / imageY))

                imageX = imageX * resizeF
                imageY = imageY * resizeF

                ' Centres the logo in its cell; the integer Rectangle rounds each edge to whole
                ' millimetres.
                bounds = New Rectangle(CInt(.Left + (_Logo_Width - imageX) / 2), CInt(.Top + (_Header_Height - imageY) / 2), CInt(imageX), CInt(imageY))

                Dim imageAttributes As New System.Drawing.Imaging.ImageAttributes()
                imageAttributes.SetColorMatrix(_ColorMatrix)

                g.DrawImage(_LogoBitmap, bounds, 0, 0, _LogoBitmap.Width, _LogoBitmap.Height, GraphicsUnit.Pixel, imageAttributes)
                imageAttributes.Dispose()


                'Rahmen
                g.DrawRectangle(Pen1, _Printer.MarginBounds)

                ' The file name goes just below the frame, outside the bottom margin line.
                g.DrawString(_FileName, Font1, Brushes.Black, .Left, .Top + .Height)

                ' The project cell takes whatever width is left, so the header always spans the
                ' margin width: 175 - 55 - 50 = 70.
                _BV_Width = .Width - _Logo_Width - _Pos_Width

                ptf1.X = .Left
                ptf1.Y = .Top + _Header_Height
                ptf2.X = ptf1.X + .Width
                ptf2.Y = ptf1.Y

                g.DrawLine(Pen1, ptf1, ptf2)

                ptf1.X = ptf1.X + _Logo_Width
                ptf1.Y = .Top
                ptf2.X = ptf1.X
                ' ptf2.Y still holds the header's bottom line, so this vertical divider spans the
                ' header only.
                g.DrawLine(Pen1, ptf1, ptf2)

                ptf1.X = ptf1.X + _BV_Width
                ptf2.X = ptf1.X
                g.DrawLine(Pen1, ptf1, ptf2)

                ' Splits the position column into an upper and a lower half; the next divider
                ' keeps ptf2.Y at this middle line, so it halves only the upper part.
                ptf1.Y = ptf1.Y + _Header_Height / 2
                ptf2.X = ptf2.X + _Pos_Width
                ptf2.Y = ptf1.Y
                g.DrawLine(Pen1, ptf1, ptf2)

                ptf1.X = ptf1.X + (_Pos_Width) / 2
                ptf1.Y = .Top
                ptf2.X = ptf1.X
                g.DrawLine(Pen1, ptf1, ptf2)


                ptf1.X = .Left
                ptf1.Y = .Top + .Height - _Footer_Height
                ptf2.X = ptf1.X + .Width
                ptf2.Y = ptf1.Y
                g.DrawLine(Pen1, ptf1, ptf2)

                ptf1.X = ptf1.X + (.Width - _Date_Width)
                ptf2.X = ptf1.X
                ptf2.Y = ptf1.Y + _Footer_Height
                g.DrawLine(Pen1, ptf1, ptf2)

                'hier Rechteck Neu
                textSize = g.MeasureString("ABC", Font1)

                rf.X = .Left + _Logo_Width + 1
                rf.Y = .Top + 1
                rf.Width = _BV_Width - 2
                rf.Height = _Header_Height - 2

                ' Each cell is clipped to its box inset by 1 mm, so text that does not fit is cut
                ' off instead of running into the next cell. The project cell holds a heading plus
                ' four lines.
                g.SetClip(rf)

                g.DrawString(_Project_Heading, Font1, Brushes.Black, rf.X, rf.Y)
                g.DrawString(_Project(0), Font1, Brushes.Black, rf.X, rf.Y + textSize.Height)
                g.DrawString(_Project(1), Font1, Brushes.Black, rf.X, rf.Y + 2 * textSize.Height)
                g.DrawString(_Project(2), Font1, Brushes.Black, rf.X, rf.Y + 3 * textSize.Height)
                g.DrawString(_addInfo, Font1, Brushes.Black, rf.X, rf.Y + 4 * textSize.Height)


                ' Upper-left quarter of the position column: the ProNr heading and value.
                rf.X = rf.X + _BV_Width
                rf.Width = _Pos_Width / 2 - 2
                rf.Height = _Header_Height / 2 - 2
                g.SetClip(rf)

                g.DrawString(_ProNr_Heading, Font1, Brushes.Black, rf.X, rf.Y)
                g.DrawString(_Project.PrNr, Font1, Brushes.Black, rf.X, rf.Y + textSize.Height)

                ' Upper-right quarter: the page heading and the Side argument.
                rf.X = rf.X + _Pos_Width / 2
                g.SetClip(rf)
                g.DrawString(_Side_Heading, Font1, Brushes.Black, rf.X, rf.Y)
                g.DrawString(Side, Font1, Brushes.Black, rf.X, rf.Y + textSize.Height)

                ' The lower half spans the full column width for the position heading and the
                ' Position argument.
                rf.X = rf.X - _Pos_Width / 2
                rf.Y = rf.Y + _Header_Height / 2
                rf.Width = _Pos_Width - 2
                g.SetClip(rf)
                g.DrawString(_Pos_Heading, Font1, Brushes.Black, rf.X, rf.Y)
                g.DrawString(Position, Font1, Brushes.Black, rf.X, rf.Y + textSize.Height)

                ' The footer's left cell holds two address lines; the date cell on the right shows
                ' today's short date.
                rf.X = .Left + 1

                rf.Y = .Top + .Height - _Footer_Height + 1
                rf.Width = .Width - _Date_Width - 2
                rf.Height = _Footer_Height - 2

                g.SetClip(rf)

                g.DrawString(_Project.Adr(0), Font1, Brushes.Black, rf.X, rf.Y)
                g.DrawString(_Project.Adr(1), Font1, Brushes.Black, rf.X, rf.Y + textSize.Height)

                rf.X = rf.X + (.Width - _Date_Width)
                rf.Width = _Date_Width - 2
                g.SetClip(rf)

                g.DrawString(_Date_Heading, Font1, Brushes.Black, rf.X, rf.Y)
                g.DrawString(Date.Now.ToShortDateString, Font1, Brushes.Black, rf.X, rf.Y + textSize.Height)
            End With
            ' Restores the state, which drops the landscape rotation and the last clip; otherwise
            ' the margin text below would be clipped into the date cell.
            g.Restore(xState)

            'Text am linken Rand
            xState = g.Save()
            ' The origin is placed one text height left of the margin, level with the footer line;
            ' rotating by -90 then makes the text run upward along the left edge.
            g.TranslateTransform(_Printer.MarginBounds.Left - g.MeasureString("ABC", Font1).Height, _Printer.MarginBounds.Top + _Printer.MarginBounds.Height - _Footer_Height)
            g.RotateTransform(-90)
            g.DrawString(_TextDALNONO_LANLADEX & _Copyright, Font1, Brushes.Black, 0, 0)
            g.Restore(xState)
            ' Only the pen and font created here are disposed; the logo bitmap stays with its
            ' owner.
            Pen1.Dispose()
            Font1.Dispose()


        End If


    End Sub

    Public Sub SetRowAtCurrentY(ByVal Y As Double)

        ' Keeps the page base and adds the row under Y: row 45, 40 rows per page, Y = Top + 9.3,
        ' height 4.5 gives 40 + 2 + 1 = 43; row 40 keeps base 0. A Y above Top counts as 0.
        _Row = Int((_Row - 1) / _RowsPage) * _RowsPage + Int(Math.Max(0, Y - _ClientBounds.Top) / _HeightRow) + 1

    End Sub
End Class
