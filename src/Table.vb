' Draws a grid table onto a Graphics surface and writes text into its cells. Init fixes the
' position, total size and counts, and splits them evenly into the row-height and column-width
' lists. The default RowHeight indexer and ColWidth then resize single rows or columns and re-sum
' the totals. AddHeadColCombine queues labelled header bands over column spans, and Draw paints
' those bands, the shaded fixed rows and columns, and the cell borders. TextMatrix, fTextMatrix
' and SelectRow find a cell by the same running sums of heights and widths. Init has to run before
' any drawing, and AddHeadColCombine after Init, which empties the band list.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing

Public Class Table
    ''' <summary>
    ''' Sets the direction of cell text in TextMatrix; the two vertical modes rotate the drawing by
    ''' 90 degrees one way or the other.
    ''' </summary>
    Enum eAlignText
        LeftToRight
        TopToBottom
        BottomToTop
    End Enum

    Private _Font As New Font("Arial", 10)
    Private _Left, _Top As Single
    Private _Rows As Int32 = 2
    Private _Cols As Int32 = 2
    Private _FixedRows As Int32 = 1
    Private _FixedCols As Int32 = 1
    Private _LineWidth As Single = 1
    ''' <summary>
    ''' Hold boxed Single values, one per row or column once Init has run; index 0 is the top row or
    ''' the left column.
    ''' </summary>
    Private _RowHeight As New System.Collections.ArrayList
    Private _ColWidth As New System.Collections.ArrayList
    Private _HeadColCombineHeight As Single = 5
    ''' <summary>
    ''' Hold the totals of the lists. Init sets them and each indexer write re-sums them, but
    ''' writing Height or Width directly changes only the total. SelectRow uses Width as the
    ''' outline's width.
    ''' </summary>
    Private _Height, _Width As Single
    Private _ColorFixed As System.Drawing.Color = Color.LightGray
    Private _ColorHeadColCombine As System.Drawing.Color = Color.White
    Private _AlignText As eAlignText = eAlignText.LeftToRight
    ''' <summary>
    ''' Init sets this object's alignment to centre both ways, so a StringFormat handed in through
    ''' StrFormat before Init is changed in place.
    ''' </summary>
    Private _StringFormat As New StringFormat
    Private _HeadColCombineList As New System.Collections.ArrayList
    ''' <summary>
    ''' OptimizedForFax takes precedence over ColorBlackWhite in Draw, giving white fills instead of
    ''' grey.
    ''' </summary>
    Private _OptimizedForFax As Boolean = False
    Private _ColorBlackWhite As Boolean = False
    ' How much Draw has cut from row 0 for the header band since Init.
    Private _HeadColCombineCut As Single

    Public Property ColorBlackWhite() As Boolean
        Get
            Return Me._ColorBlackWhite
        End Get

        Set(ByVal Value As Boolean)
            Me._ColorBlackWhite = Value
        End Set
    End Property

    Public Property OptimizedForFax() As Boolean
        Get
            Return Me._OptimizedForFax
        End Get

        Set(ByVal Value As Boolean)
            Me._OptimizedForFax = Value
        End Set
    End Property

    Public Property Left() As Single
        Get
            Return Me._Left
        End Get

        Set(ByVal Value As Single)
            Me._Left = Value
        End Set
    End Property

    Public Property Top() As Single
        Get
            Return Me._Top
        End Get

        Set(ByVal Value As Single)
            Me._Top = Value
        End Set
    End Property

    Public Property Rows() As Int32
        Get
            Return Me._Rows
        End Get

        Set(ByVal Value As Int32)
            ' Clears the heights, so after changing Rows only Init refills them; until then the
            ' indexer reads 0 and ignores writes.
            Me._RowHeight.Clear()
            Me._Rows = Math.Max(Value, 1)
            Me._RowHeight.Capacity = Value
        End Set
    End Property

    Public Property Cols() As Int32
        Get
            Return Me._Cols
        End Get

        Set(ByVal Value As Int32)
            Me._Cols = Math.Max(Value, 1)
            ' Unlike Rows, this keeps the widths of the columns that stay, and a new column
            ' starts at width 0 until ColWidth sets it. Init clears the list and adds its own.
            If Me._ColWidth.Count > Me._Cols Then Me._ColWidth.RemoveRange(Me._Cols, Me._ColWidth.Count - Me._Cols)
            ' The Count > 0 test leaves an empty list empty, which lets Init add its own widths.
            ' With widths 50, 50, 50, setting Cols to 5 gives 50, 50, 50, 0, 0, and setting it to
            ' 2 gives 50, 50. Width is not re-summed until the next ColWidth write.
            Do While Me._ColWidth.Count > 0 And Me._ColWidth.Count < Me._Cols
                Me._ColWidth.Add(0.0F)
            Loop
            Me._ColWidth.Capacity = Value
        End Set
    End Property

    Public Property FixedRows() As Int32
        Get
            Return Me._FixedRows
        End Get

        Set(ByVal Value As Int32)
            ' Zero fixed rows or columns means Draw shades none on that side.
            Me._FixedRows = Math.Max(Value, 0)
        End Set
    End Property

    Public Property FixedCols() As Int32
        Get
            Return Me._FixedCols
        End Get

        Set(ByVal Value As Int32)
            Me._FixedCols = Math.Max(Value, 0)
        End Set
    End Property

    Public Property Height() As Single
        Get
            Return Me._Height
        End Get

        Set(ByVal Value As Single)
            Me._Height = Value
        End Set
    End Property

    Public Property Width() As Single
        Get
            Return Me._Width
        End Get

        Set(ByVal Value As Single)
            Me._Width = Value
        End Set
    End Property

    Public Property ColorFixed() As System.Drawing.Color
        Get
            Return Me._ColorFixed
        End Get

        Set(ByVal Value As System.Drawing.Color)
            Me._ColorFixed = Value
        End Set
    End Property

    Public Property Font() As Font
        Get
            Return Me._Font
        End Get

        Set(ByVal Value As Font)
            Me._Font = Value
        End Set
    End Property

    ''' <summary>
    ''' As the default property, table(i) reads or writes a row height. An index past the list reads
    ''' 0, and a write there is ignored. A write re-sums Height: three rows of 20 with row 1 set to
    ''' 30 give 70.
    ''' </summary>
    Default Public Property RowHeight(ByVal Index As Int32) As Single
        Get
            If Index < Me._RowHeight.Count Then
                Return CSng(Me._RowHeight(Index))
            Else
                Return 0
            End If
        End Get

        Set(ByVal Value As Single)
            If Index < Me._RowHeight.Count Then
                Me._RowHeight(Index) = Value
                Me._Height = 0
                For i As Int32 = 0 To Me._RowHeight.Count - 1
                    Me._Height += CSng(Me._RowHeight(i))
                Next
            End If
        End Set
    End Property

    Public Property AlignText() As eAlignText
        Get
            Return Me._AlignText
        End Get

        Set(ByVal Value As eAlignText)
            Me._AlignText = Value
        End Set
    End Property

    Public Property StrFormat() As System.Drawing.StringFormat
        Get
            Return Me._StringFormat
        End Get

        Set(ByVal value As System.Drawing.StringFormat)
            Me._StringFormat = value
        End Set
    End Property

    Public Property LineWidth() As Single
        Get
            Return Me._LineWidth
        End Get

        Set(ByVal Value As Single)
            Me._LineWidth = Value
        End Set
    End Property

    Public Property HeadColCombineHeight() As Single
        Get
            Return Me._HeadColCombineHeight
        End Get

        Set(ByVal Value As Single)
            Me._HeadColCombineHeight = Value
        End Set
    End Property

    Public Property ColorHeadColCombine() As System.Drawing.Color
        Get
            Return Me._ColorHeadColCombine
        End Get

        Set(ByVal Value As System.Drawing.Color)
            Me._ColorHeadColCombine = Value
        End Set
    End Property

    ''' <summary>
    ''' Cols comes before Rows here. The counts pass through the Rows and Cols setters first, so the
    ''' split uses the clamped values. Init(10, 10, 300, 100, 3, 4) gives three columns of 100 and
    ''' four rows of 25, and a count of 0 gives one row or column of the full size.
    ''' </summary>
    Public Sub Init(ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single, ByVal Cols As Int32, ByVal Rows As Int32)
        Me._RowHeight.Clear()
        Me._ColWidth.Clear()
        Me._HeadColCombineList.Clear()
        ' A new table starts with a full row 0, so the next Draw cuts the band from it afresh.
        Me._HeadColCombineCut = 0
        Me._Left = Left
        Me._Top = Top
        Me._Width = Width
        Me._Height = Height
        Me.Rows = Rows
        Me.Cols = Cols
        Me._RowHeight.Add(Me._Height / Me._Rows)
        Me._ColWidth.Add(Me._Width / Me._Cols)
        For i As Integer = 1 To Me._Rows - 1
            Me._RowHeight.Add(Me._RowHeight(0))
        Next
        For i As Integer = 1 To Me._Cols - 1
            Me._ColWidth.Add(Me._ColWidth(0))
        Next
        Me._StringFormat.Alignment = StringAlignment.Center
        Me._StringFormat.LineAlignment = StringAlignment.Center
    End Sub

    Public Property ColWidth(ByVal Index As Int32) As Single
        Get
            If Index < Me._ColWidth.Count Then
                Return CSng(Me._ColWidth(Index))
            Else
                Return 0
            End If
        End Get

        Set(ByVal Value As Single)
            If Index < Me._ColWidth.Count Then
                Me._ColWidth(Index) = Value
                Me._Width = 0
                For i As Int32 = 0 To Me._ColWidth.Count - 1
                    Me._Width += CSng(Me._ColWidth(i))
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' The weights 0.3, 0.59 and 0.11 add up to 1, so the grey stays within 0 to 255. Pure red
    ''' gives 76.5, which the conversion to Integer rounds to the even 76. Alpha is always set to
    ''' 255.
    ''' </summary>
    Private Function ConvertColorToBlackWhite(ByVal CurrentColor As Color) As Color
        Dim Value As Integer = (CurrentColor.R * 0.3) + _
                               (CurrentColor.G * 0.59) + _
                               (CurrentColor.B * 0.11)
        Return Color.FromArgb(255, Value, Value, Value)
    End Function

    Public Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim myPen As New System.Drawing.Pen(Color.Black, Me._LineWidth)
        Dim xPos As Single = Me._Left
        Dim yPos As Single = Me._Top
        Dim FixedColor As Color = Me._ColorFixed
        Dim HeadColor As Color = Me._ColorHeadColCombine

        ' Fax output uses white fills. Otherwise, black-and-white mode greys the fixed and header
        ' colours and leaves the black pen as it is.
        If Me._OptimizedForFax Then
            FixedColor = Color.White
            HeadColor = Color.White
        ElseIf Me._ColorBlackWhite Then
            FixedColor = ConvertColorToBlackWhite(Me._ColorFixed)
            HeadColor = ConvertColorToBlackWhite(Me._ColorHeadColCombine)
        End If
        Dim FixedBrush As New SolidBrush(FixedColor)

        If Me._HeadColCombineList.Count > 0 Then
            ' The header band is cut from row 0's stored height so the total height stays the
            ' same. It is cut once, so a repaint keeps the rows, and TextMatrix and SelectRow
            ' then use the reduced value.
            Me._RowHeight(0) = CSng(Me._RowHeight(0)) + Me._HeadColCombineCut - Me._HeadColCombineHeight
            Me._HeadColCombineCut = Me._HeadColCombineHeight
            For Index As Integer = 0 To Me._HeadColCombineList.Count - 1
                Dim Item As TableHeaderColCombine = Me._HeadColCombineList(Index)
                Dim Width As Single
                xPos = Me._Left
                ' A band starts at Left plus the widths of the columns before StartCol and spans
                ' StartCol to EndCol inclusive. With columns of 100, a band from 1 to 2 starts at
                ' Left + 100 and is 200 wide. Both values must be valid column indices.
                For i As Integer = 0 To Item.StartCol - 1
                    xPos += CSng(Me._ColWidth(i))
                Next
                Width = 0
                For i As Integer = Item.StartCol To Item.EndCol
                    Width += CSng(Me._ColWidth(i))
                Next
                ' Every band sits at the same y, so the bands form one strip, and a later band
                ' paints over an earlier one where their spans overlap.
                Using HeadBrush As New SolidBrush(HeadColor), HeadFont As New System.Drawing.Font(Me._Font.Name, Me._Font.Size, FontStyle.Bold)
                    g.FillRectangle(HeadBrush, xPos, yPos, Width, Me._HeadColCombineHeight)
                    g.DrawRectangle(myPen, xPos, yPos, Width, Me._HeadColCombineHeight)
                    g.DrawString(Item.Text, HeadFont, Brushes.Black, New RectangleF(xPos, yPos, Width, Me._HeadColCombineHeight + Me._LineWidth), Me._StringFormat)
                End Using
            Next
            ' Rows begin below the band, and because row 0 has already been shortened by the same
            ' amount, the grid ends where it would without bands.
            yPos += Me._HeadColCombineHeight
        End If

        ' Each row's y is the previous y plus the previous row's height, and x restarts at Left on
        ' column 0, so the cells tile without gaps.
        For Row As Int32 = 0 To Me._Rows - 1
            If Row > 0 Then
                yPos += CSng(Me._RowHeight(Row - 1))
            End If
            For Col As Int32 = 0 To Me._Cols - 1
                If Col = 0 Then
                    xPos = Me._Left
                Else
                    xPos += CSng(Me._ColWidth(Col - 1))
                End If
                ' A cell is shaded if it lies in the first FixedCols columns or the first
                ' FixedRows rows. It is filled before its border is drawn so the line stays on
                ' top.
                If Col < Me._FixedCols Or Row < Me._FixedRows Then
                    g.FillRectangle(FixedBrush, xPos, yPos, CSng(Me._ColWidth(Col)), CSng(Me._RowHeight(Row)))
                End If
                g.DrawRectangle(myPen, xPos, yPos, CSng(Me._ColWidth(Col)), CSng(Me._RowHeight(Row)))
            Next
        Next
        FixedBrush.Dispose()
        myPen.Dispose()
    End Sub

    ''' <summary>
    ''' Row and Col must lie within the lists, since the cell size is read straight from them. A
    ''' literal "\n" in Text becomes a line break. The saved graphics state is restored at the end,
    ''' so the caller's transform is left untouched.
    ''' </summary>
    Public Sub TextMatrix(ByRef g As System.Drawing.Graphics, ByVal Row As Int32, ByVal Col As Int32, ByVal Text As String, Optional ByVal [FontStyle] As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular)
        Dim myFont As New Font(Me._Font.Name, Me._Font.Size, [FontStyle])
        Dim xPos As Single = Me._Left
        Dim yPos As Single = Me._Top
        Dim preState As System.Drawing.Drawing2D.GraphicsState
        Dim i As Int32

        preState = g.Save()
        If Me._HeadColCombineList.Count > 0 Then
            yPos += Me._HeadColCombineHeight
        End If
        For i = 1 To Col
            xPos += CSng(Me._ColWidth(i - 1))
        Next
        For i = 1 To Row
            yPos += CSng(Me._RowHeight(i - 1))
        Next
        Text = Text.Replace("\n", ControlChars.CrLf)
        g.TranslateTransform(xPos, yPos)
        Select Case Me._AlignText
            ' Rotating by -90 turns the x axis upward, and the shift by the row height moves the
            ' origin to the cell's bottom-left. The rectangle therefore runs the row height upward
            ' and the column width to the right.
            Case eAlignText.BottomToTop
                g.RotateTransform(-90)
                g.TranslateTransform(-CSng(Me._RowHeight(Row)), 0)

                g.DrawString(Text, myFont, Brushes.Black, New RectangleF(0, 0, CSng(Me._RowHeight(Row)), CSng(Me._ColWidth(Col))), Me._StringFormat)
            ' Rotating by 90 turns the x axis downward, and the shift by the column width moves
            ' the origin to the cell's top-right, so the text runs down the cell.
            Case eAlignText.TopToBottom
                g.RotateTransform(90)
                g.TranslateTransform(0, -CSng(Me._ColWidth(Col)))

                g.DrawString(Text, myFont, Brushes.Black, New RectangleF(0, 0, CSng(Me._RowHeight(Row)), CSng(Me._ColWidth(Col))), Me._StringFormat)
            Case eAlignText.LeftToRight
                g.DrawString(Text, myFont, Brushes.Black, New RectangleF(0, 0, CSng(Me._ColWidth(Col)), CSng(Me._RowHeight(Row))), Me._StringFormat)
        End Select
        g.Restore(preState)
        myFont.Dispose()
    End Sub

    ''' <summary>
    ''' Splits Text on a literal "\n" and on "|", and passes each line to FString with x at the
    ''' cell's horizontal centre, whatever the alignment. sz first measures the whole unsplit text
    ''' with the table font, not the styled one.
    ''' </summary>
    Public Sub fTextMatrix(ByRef g As System.Drawing.Graphics, ByVal Row As Int32, ByVal Col As Int32, ByVal Text As String, Optional ByVal [FontStyle] As System.Drawing.FontStyle = System.Drawing.FontStyle.Regular)
        Dim myFont As New Font(Me._Font.Name, Me._Font.Size, [FontStyle])
        Dim xPos As Single = Me._Left
        Dim yPos As Single = Me._Top
        Dim i As Int32
        Dim sz As System.Drawing.SizeF = g.MeasureString(Text, Me._Font)
        Dim FMText As FString
        Dim TextArr() As String

        If Me._HeadColCombineList.Count > 0 Then
            yPos += Me._HeadColCombineHeight
        End If
        For i = 1 To Col
            xPos += CSng(Me._ColWidth(i - 1))
        Next
        For i = 1 To Row
            yPos += CSng(Me._RowHeight(i - 1))
        Next
        FMText = New FString
        Select Case Me._StringFormat.Alignment
            Case StringAlignment.Near
                FMText.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Left
            Case StringAlignment.Center
                FMText.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Center
            Case StringAlignment.Far
                FMText.HorizontalAlignment = Windows.Forms.HorizontalAlignment.Right
        End Select
        FMText.VerticalAlignment = StringAlignment.Far

        Text = Text.Replace("\n", "|")
        TextArr = Text.Split("|"c)
        yPos += (CSng(Me._RowHeight(Row)) / 2) - (((TextArr.GetUpperBound(0) + 1) * sz.Height) / 1.5)

        For i = 0 To TextArr.GetUpperBound(0)
            sz = g.MeasureString(TextArr(i), Me._Font)
            FMText.Draw(TextArr(i), g, myFont, Brushes.Black, xPos + (CSng(Me._ColWidth(Col)) / 2), yPos + ((i + 1) * sz.Height))
        Next

        myFont.Dispose()
    End Sub

    ''' <summary>
    ''' Outlines a row across the full Width with a pen twice LineWidth thick, inset by 2 ×
    ''' LineWidth on every side. LineWidth 1, Left 10, Width 300 and a row 25 high give a rectangle
    ''' at x 12, width 296, height 21. Only ColorBlackWhite turns the red grey.
    ''' </summary>
    Public Sub SelectRow(ByRef g As System.Drawing.Graphics, ByVal Row As Int32)
        Dim i As Int32
        Dim yPos As Single = Me._Top
        Dim pen As System.Drawing.Pen
        Dim SelectColor As Color

        If Me._HeadColCombineList.Count > 0 Then
            yPos += Me._HeadColCombineHeight
        End If
        For i = 1 To Row
            yPos += CSng(Me._RowHeight(i - 1))
        Next
        SelectColor = Color.Red
        If Me._ColorBlackWhite Then
            SelectColor = ConvertColorToBlackWhite(SelectColor)
        End If
        pen = New Pen(SelectColor, 2 * Me._LineWidth)
        g.DrawRectangle(pen, Me._Left + (2 * Me._LineWidth), yPos + (2 * Me._LineWidth), Me._Width - (4 * Me._LineWidth), CSng(Me._RowHeight(Row)) - (4 * Me._LineWidth))
        pen.Dispose()
    End Sub

    ''' <summary>
    ''' Bands are drawn in the order they are added, and Init clears them.
    ''' </summary>
    Public Sub AddHeadColCombine(ByVal startCol As Int32, ByVal endCol As Int32, ByVal text As String)
        Me._HeadColCombineList.Add(New TableHeaderColCombine(startCol, endCol, text))
    End Sub
End Class

''' <summary>
''' Describes one header band: StartCol and EndCol are inclusive column indices, and Draw centres
''' Text in bold over them.
''' </summary>
Public Structure TableHeaderColCombine
    Private _StartCol As Int32
    Private _EndCol As Int32
    Private _Text As String

    Public Property StartCol() As Int32
        Get
            Return Me._StartCol
        End Get

        Set(ByVal Value As Int32)
            Me._StartCol = Value
        End Set
    End Property

    Public Property EndCol() As Int32
        Get
            Return Me._EndCol
        End Get

        Set(ByVal Value As Int32)
            Me._EndCol = Value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return Me._Text
        End Get

        Set(ByVal Value As String)
            Me._Text = Value
        End Set
    End Property

    Public Sub New(ByVal startCol As Int32, ByVal endCol As Int32, ByVal text As String)
        Me._StartCol = startCol
        Me._EndCol = endCol
        Me._Text = text
    End Sub
End Structure
