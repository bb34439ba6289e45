' A 16×16 icon showing one image per status value. Setting Status invalidates the control, and
' Paint draws the matching image.
Imports System.Windows.Forms
Imports System.Drawing

Public Class VisualStatus

    Enum eVisualStatus
        OK
        IsError
        IsWarnung
        IsInformation
        Tip
    End Enum
    Private _VisualStatus As eVisualStatus = eVisualStatus.OK

    Public Property Status() As eVisualStatus
        Get
            Return _VisualStatus
        End Get
        Set(ByVal Value As eVisualStatus)
            _VisualStatus = Value
            Me.Invalidate()
        End Set

    End Property

    Private Sub VisualStatus_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.Width = 16
        Me.Height = 16

    End Sub

    ' Paint Befehel "Image"

    Private Sub VisualStatus_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' The enum value is used as the image index, OK = 0 to Tip = 4, so the ImageList1 order
        ' must follow the enum.
        e.Graphics.DrawImage(ImageList1.Images(_VisualStatus), 0, 0)

    End Sub
End Class
