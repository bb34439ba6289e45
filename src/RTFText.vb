''' <summary>
''' Writes text into a RichTextBox at its current selection, either plain or through a small markup.
''' The markup expands tab counts and applies bold, underline, italic or strikeout to marked runs.
''' RTFBox must be set before OutText or fOutText is called, since only Clear checks it for Nothing.
''' </summary>
Public Class RTFText

    Public Shared cCrLf As String = ControlChars.CrLf

    Private _RTFBox As System.Windows.Forms.RichTextBox = Nothing
    Public Property RTFBox() As System.Windows.Forms.RichTextBox
        Get
            Return Me._RTFBox
        End Get

        Set(ByVal Value As System.Windows.Forms.RichTextBox)
            Me._RTFBox = Value
        End Set
    End Property

    Public Sub Clear()
        If Me._RTFBox Is Nothing = False Then
            Me._RTFBox.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Each write replaces the box's current selection and leaves the caret after it, so successive
    ''' calls continue where the caret is. With no Text and CrLf set, it writes just a line break.
    ''' </summary>
    Public Sub OutText(Optional ByVal Text As String = "", Optional ByVal CrLf As Boolean = True)
        With Me._RTFBox
            If Text.Length > 0 Then .SelectedText = Text
            If CrLf Then .SelectedText = cCrLf
        End With
    End Sub
    Public Sub fOutText(Optional ByVal FText As String = "", Optional ByVal CrLf As Boolean = True)
        Dim Text As String = FText
        Dim Tag As String = ""
        Dim Value As String = ""
        Dim i, j, z, b1, e1 As Integer

        ' A literal backslash-t followed by [N] becomes N literal backslash-t pairs before those
        ' turn into tab characters. For "a\t[3]b", b1 lands on the 3 and e1 on the last digit,
        ' giving "a\t\t\tb". Without a closing bracket only one character is read as the count,
        ' and a count that isn't a number throws.
        Do
            z = Text.IndexOf("\t[")
            If z >= 0 Then
                b1 = z + 3
                e1 = Text.Substring(b1 + 1).IndexOf("]"c) + b1
                If e1 < b1 Then
                    e1 = b1
                End If
                j = Convert.ToInt32(Text.Substring(b1, e1 - b1 + 1))
                Value = ""
                For i = 1 To j
                    Value += "\t"
                Next
                Text = Text.Substring(0, b1 - 3) + Value + Text.Substring(e1 + 2)
            End If
        Loop While Text.IndexOf("\t[") <> -1
        Text = Text.Replace("\t", ControlChars.Tab)
        ' Each </TAG/value/> run is written in the box's font plus that style. For "x</bold/hi/>
        ' y" it writes "x", then "hi" in bold, leaving " y" for the end. Tags are matched in upper
        ' case, and an unknown tag writes its value unstyled.
        Do
            b1 = Text.IndexOf("</")
            If b1 = -1 Then
                Exit Do
            End If
            If b1 > 0 Then
                Me._RTFBox.SelectedText = Text.Substring(0, b1)
            End If
            Text = Text.Substring(b1 + 2)

            z = Text.IndexOf("/"c)
            e1 = Text.Substring(z).IndexOf("/>") + z
            Tag = Text.Substring(0, z).ToUpper()
            Value = Text.Substring(z + 1, e1 - z - 1)
            Text = Text.Substring(e1 + 2)

            Select Case Tag
                Case "BOLD"
                    Me._RTFBox.SelectionFont = New Font(Me._RTFBox.Font.Name, Me._RTFBox.Font.Size, Me._RTFBox.Font.Style Or FontStyle.Bold)
                    Me._RTFBox.SelectedText = Value
                    ' Resetting SelectionFont stops the style from carrying on into text written
                    ' after the run.
                    Me._RTFBox.SelectionFont = Me._RTFBox.Font
                Case "UNL"
                    Me._RTFBox.SelectionFont = New Font(Me._RTFBox.Font.Name, Me._RTFBox.Font.Size, Me._RTFBox.Font.Style Or FontStyle.Underline)
                    Me._RTFBox.SelectedText = Value
                    Me._RTFBox.SelectionFont = Me._RTFBox.Font
                Case "ITA"
                    Me._RTFBox.SelectionFont = New Font(Me._RTFBox.Font.Name, Me._RTFBox.Font.Size, Me._RTFBox.Font.Style Or FontStyle.Italic)
                    Me._RTFBox.SelectedText = Value
                    Me._RTFBox.SelectionFont = Me._RTFBox.Font
                Case "STO"
                    Me._RTFBox.SelectionFont = New Font(Me._RTFBox.Font.Name, Me._RTFBox.Font.Size, Me._RTFBox.Font.Style Or FontStyle.Strikeout)
                    Me._RTFBox.SelectedText = Value
                    Me._RTFBox.SelectionFont = Me._RTFBox.Font
                Case Else
                    Me._RTFBox.SelectedText = Value
            End Select
        Loop

        If Text <> "" Then
            Me._RTFBox.SelectedText = Text
        End If
        If CrLf Then
            Me._RTFBox.SelectedText = cCrLf
        End If
    End Sub
End Class
