' Paints through an off-screen bitmap cleared to a key colour. Subclasses draw in DoPaint, and
' every pixel still in the key colour becomes transparent before the image is drawn on the
' control.
Imports System.Drawing.Imaging
Imports System.Windows.Forms

Public Class TransparencyControl
    Inherits Control

    Private _TransparenyColor As Color = Color.Green

    Public Property TransparenyColor() As Color
        Get
            Return _TransparenyColor
        End Get
        Set(ByVal Value As Color)
            _TransparenyColor = Value
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        ' Needed so that setting BackColor to Color.Transparent below is accepted.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.ContainerControl, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.FixedHeight, True)
        SetStyle(ControlStyles.FixedWidth, True)
        SetStyle(ControlStyles.Selectable, False)

        Me.BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim myBitmap As New Bitmap(Me.Width, Me.Height)
        Dim myGraphics As Graphics = Graphics.FromImage(myBitmap)

        myGraphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.HighQuality
        myGraphics.InterpolationMode = System.Drawing.Drawing2D.InterpolationMode.HighQualityBicubic

        ' Any pixel DoPaint draws in exactly this colour is also made transparent.
        myGraphics.Clear(_TransparenyColor)
        DoPaint(myGraphics)

        myBitmap.MakeTransparent(_TransparenyColor)
        e.Graphics.DrawImage(myBitmap, 0, 0)
        myGraphics.Dispose()
        myBitmap.Dispose()
    End Sub

    Protected Overridable Sub DoPaint(ByVal g As Graphics)
    End Sub
End Class
