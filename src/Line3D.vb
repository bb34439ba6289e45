' Paints a two-tone horizontal rule, a 1-pixel line in Color1 directly above one in Color2, inside
' a control whose height is held at 10 on every resize.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class Line3D

    Private _Color1 As System.Drawing.Color = Color.Gray
    Private _Color2 As System.Drawing.Color = Color.White

    Public Property Color1() As System.Drawing.Color
        Get
            Return _Color1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            ' The new colour is used from the next Paint.
            _Color1 = Value
        End Set
    End Property

    Public Property Color2() As System.Drawing.Color
        Get
            Return _Color2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _Color2 = Value
        End Set
    End Property

    Private Sub Line3D_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Using Pen1 As New System.Drawing.Pen(_Color1, 1), Pen2 As New System.Drawing.Pen(_Color2, 1)
            ' Rows 1 and 2 run from x 1 to the full width, so the rest of the 10-pixel height
            ' stays unpainted.
            e.Graphics.DrawLine(Pen1, 1, 1, Me.Size.Width, 1)
            e.Graphics.DrawLine(Pen2, 1, 2, Me.Size.Width, 2)
        End Using
    End Sub

    Private Sub Line3D_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Height = 10
    End Sub


End Class
