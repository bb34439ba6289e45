' Paints the control with a vertical gradient from Color1 at the top edge to Color2 at half its
' height. The gradient is drawn first into an offscreen bitmap, which is then copied onto the
' control in one call. Setting Color1 or Color2 does not itself repaint the control.
Imports System.Drawing.Drawing2D

Public Class ColorBar

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private _Color1 As Color = Color.Blue
    Private _Color2 As Color = Color.LightBlue

    Public Property Color1() As Color
        Get
            Return Me._Color1
        End Get

        Set(ByVal Value As Color)
            Me._Color1 = Value
        End Set
    End Property

    Public Property Color2() As Color
        Get
            Return Me._Color2
        End Get

        Set(ByVal Value As Color)
            Me._Color2 = Value
        End Set
    End Property

    Private Sub ColorBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Dim bm As Bitmap
        Dim g As Graphics
        Dim lgb As LinearGradientBrush
        ' Width is held to at least 10 pixels so the bitmap never gets a zero width, while Height
        ' is used as it is.
        Dim rFill As Rectangle = New Rectangle(0, 0, Math.Max(Me.Width, 10), Me.Height)

        bm = New Bitmap(rFill.Width, rFill.Height)
        g = Graphics.FromImage(bm)
        lgb = New LinearGradientBrush(New Point(0, 0), New Point(0, CInt(rFill.Height / 2)), Me.Color1, Me.Color2)
        lgb.WrapMode = WrapMode.TileFlipX
        g.FillRectangle(lgb, rFill)
        e.Graphics.DrawImage(bm, 0, 0, rFill, GraphicsUnit.Pixel)
        lgb.Dispose()
        g.Dispose()
        bm.Dispose()
    End Sub
End Class
