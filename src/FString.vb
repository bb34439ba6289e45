''' <summary>
''' One line of text drawn with the inline markup of RTFText.fOutText: &lt;/TAG/value/&gt; with
''' BOLD, UNL, ITA and STO adds that style to the given font, any other tag writes its value
''' plain. The parts are written side by side from the aligned start.
''' </summary>
Public Class FString

    Private _HorizontalAlignment As HorizontalAlignment = HorizontalAlignment.Left
    Private _VerticalAlignment As StringAlignment = StringAlignment.Near
    Private _TextWidth As Single

    ''' <summary>
    ''' Left puts the text's left edge at x, Center its middle and Right its right edge.
    ''' </summary>
    Public Property HorizontalAlignment() As HorizontalAlignment
        Get
            Return _HorizontalAlignment
        End Get
        Set(ByVal Value As HorizontalAlignment)
            _HorizontalAlignment = Value
        End Set
    End Property

    ''' <summary>
    ''' Near puts the text's top at y, Center its middle and Far its bottom.
    ''' </summary>
    Public Property VerticalAlignment() As StringAlignment
        Get
            Return _VerticalAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            _VerticalAlignment = Value
        End Set
    End Property

    ''' <summary>
    ''' The width of the line of the last Draw, in the units of its Graphics.
    ''' </summary>
    Public ReadOnly Property TextWidth() As Single
        Get
            Return _TextWidth
        End Get
    End Property

    Public Sub Draw(ByVal Text As String, ByVal g As Graphics, ByVal Font As Font, ByVal Brush As Brush, ByVal x As Single, ByVal y As Single)
        Dim Parts As New List(Of String)
        Dim Fonts As New List(Of Font)
        Dim Widths As New List(Of Single)
        Dim strfmt As New StringFormat(StringFormat.GenericTypographic)
        Dim Height As Single = 0
        Dim b1, z, e1 As Integer
        Dim Tag As String
        Dim Style As FontStyle

        ' Split as fOutText does: plain text up to "</", the tag up to "/", the value up to "/>".
        Do
            b1 = Text.IndexOf("</")
            If b1 = -1 Then Exit Do
            If b1 > 0 Then
                Parts.Add(Text.Substring(0, b1))
                Fonts.Add(Font)
            End If
            Text = Text.Substring(b1 + 2)
            z = Text.IndexOf("/"c)
            e1 = Text.Substring(z).IndexOf("/>") + z
            Tag = Text.Substring(0, z).ToUpper()
            Parts.Add(Text.Substring(z + 1, e1 - z - 1))
            Text = Text.Substring(e1 + 2)
            Select Case Tag
                Case "BOLD" : Style = FontStyle.Bold
                Case "UNL" : Style = FontStyle.Underline
                Case "ITA" : Style = FontStyle.Italic
                Case "STO" : Style = FontStyle.Strikeout
                Case Else : Style = FontStyle.Regular
            End Select
            Fonts.Add(New Font(Font, Font.Style Or Style))
        Loop
        If Text <> "" Then
            Parts.Add(Text)
            Fonts.Add(Font)
        End If

        ' Trailing spaces count, so the parts join up as typed.
        strfmt.FormatFlags = strfmt.FormatFlags Or StringFormatFlags.MeasureTrailingSpaces
        _TextWidth = 0
        For i As Integer = 0 To Parts.Count - 1
            Dim sz As SizeF = g.MeasureString(Parts(i), Fonts(i), New PointF(0, 0), strfmt)
            Widths.Add(sz.Width)
            _TextWidth += sz.Width
            Height = Math.Max(Height, sz.Height)
        Next

        Select Case _HorizontalAlignment
            Case HorizontalAlignment.Center : x -= _TextWidth / 2
            Case HorizontalAlignment.Right : x -= _TextWidth
        End Select
        Select Case _VerticalAlignment
            Case StringAlignment.Center : y -= Height / 2
            Case StringAlignment.Far : y -= Height
        End Select

        For i As Integer = 0 To Parts.Count - 1
            g.DrawString(Parts(i), Fonts(i), Brush, x, y, strfmt)
            x += Widths(i)
        Next
    End Sub
End Class
