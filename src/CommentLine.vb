' Shows a caption label followed by a horizontal etched line that fills the remaining width.
' Setting Text or Font re-runs the resize layout, and the line's two colours pass straight through
' to the inner line control.
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Public Class CommentLine

    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)> Public Overrides Property [Text]() As String
        Get
            Return Me.Label1.Text
        End Get
        Set(ByVal Value As String)
            Me.Label1.Text = Value
            ' Re-runs the layout so the line follows a longer or shorter caption.
            Me.OnResize(Nothing)
        End Set
    End Property
    Public Overrides Property Font() As Drawing.Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Drawing.Font)
            MyBase.Font = Value
            Me.Label1.Font = Value
            Me.OnResize(Nothing)
        End Set
    End Property
    Public Overrides Property ForeColor() As Drawing.Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As Drawing.Color)
            MyBase.ForeColor = Value
            Me.Label1.ForeColor = Value
        End Set
    End Property

    Private _ColorPanel As System.Drawing.Color = System.Drawing.Color.Gray
    Private _ColorFont As System.Drawing.Color = System.Drawing.Color.White

    Public Property Color1() As System.Drawing.Color
        Get
            Return Me.Line3D1.Color1
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.Line3D1.Color1 = Value
        End Set
    End Property

    Public Property Color2() As System.Drawing.Color
        Get
            Return Me.Line3D1.Color2
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.Line3D1.Color2 = Value
        End Set
    End Property

    Private Sub CommentLine_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' For example, height 30 with a 20-high label gives top 5; the Height change below fires
        ' Resize again, which then sets top 0.
        Me.Label1.Top = (Me.Height - Me.Label1.Height) / 2
        Me.Height = Me.Label1.Height
        Me.Line3D1.Left = Me.Label1.Left + Me.Label1.Width + 10
        ' With the line's fixed height of 10, a 20-high control gives top 5.
        Me.Line3D1.Top = (Me.Height - Me.Line3D1.Height) / 2
        ' A label at 0 with width 100 in a 300-wide control gives the line left 110 and width 185.
        Me.Line3D1.Width = Me.Width - Me.Line3D1.Left - 5
    End Sub

End Class
