Imports System.Globalization
Imports System.Threading

''' <summary>
''' Hosts controls on a real Form under Xvfb, as a program does, with a TextBox to move the focus
''' on to. A message box shown while the focus moves is closed and its caption kept in Messages.
''' </summary>
Friend Class Host
    Implements IDisposable

    Public ReadOnly Form As New Form
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly _Other As New TextBox With {.Top = 300}

    Public Sub New(ParamArray Controls() As Control)
        Form.Controls.AddRange(Controls)
        Form.Controls.Add(_Other)
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Focus goes into the field, Text is typed and the focus moves on.</summary>
    Public Sub EnterAndLeave(ByVal Field As Control, ByVal Text As String)
        Field.Focus()
        Field.Text = Text
        Using t As New System.Windows.Forms.Timer With {.Interval = 50}
            AddHandler t.Tick, AddressOf CloseMessages
            t.Start()
            _Other.Focus()
            Application.DoEvents()
        End Using
    End Sub

    Private Sub CloseMessages(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f IsNot Form Then
                Messages.Add(f.Text)
                f.Close()
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Form.Dispose()
    End Sub

    ' The box around the pixels darker than light grey in a rectangle.
    Public Shared Function Ink(ByVal bm As Bitmap, ByVal r As Rectangle) As Rectangle
        Dim x0 = Integer.MaxValue, y0 = Integer.MaxValue, x1 = -1, y1 = -1
        For y = r.Top To r.Bottom - 1
            For x = r.Left To r.Right - 1
                If bm.GetPixel(x, y).GetBrightness() < 0.75 Then
                    x0 = Math.Min(x0, x) : y0 = Math.Min(y0, y) : x1 = Math.Max(x1, x) : y1 = Math.Max(y1, y)
                End If
            Next
        Next
        Return If(x1 < 0, Rectangle.Empty, Rectangle.FromLTRB(x0, y0, x1 + 1, y1 + 1))
    End Function

    ''' <summary>Runs Body under a fixed culture.</summary>
    Public Shared Sub InCulture(ByVal Name As String, ByVal Body As Action)
        Dim Saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = New CultureInfo(Name)
        Try
            Body()
        Finally
            Thread.CurrentThread.CurrentCulture = Saved
        End Try
    End Sub
End Class
