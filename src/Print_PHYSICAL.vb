' Turns margin settings in millimetres into a MarginBounds rectangle measured from the printer's
' printable origin, which PageFrame uses to place its frame and client area. SetMarginBounds must
' run first: it stores the PrintDocument and margins, reads physical offsets and sizes through
' GetDeviceCaps on a measurement graphics handle, and picks the portrait or landscape layout from
' the document's default page settings. An InvalidPrinterException is caught and reported through
' InvalidPrinterException and ExceptionMessage, leaving the earlier bounds unchanged. Drive270
' rotates a Graphics for landscape output using the same bounds and margins.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Public Class Print_PHYSICAL

    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer

    Private Const PHYSICALOFFSETX As Integer = 112
    Private Const PHYSICALOFFSETY As Integer = 113
    ''' <summary>
    ''' HORZSIZE and VERTSIZE already return millimetres, while the offset and physical sizes come
    ''' in device pixels and are converted with the matching LOGPIXELS value.
    ''' </summary>
    Private Const HORZSIZE As Integer = 4
    Private Const VERTSIZE As Integer = 6
    Private Const LOGPIXELSX As Integer = 88
    Private Const LOGPIXELSY As Integer = 90
    Private Const PHYSICALWIDTH As Integer = 110
    Private Const PHYSICALHEIGHT As Integer = 111

    Private m_OffSet_X As Double
    Private m_OffSet_Y As Double
    Private m_PrintWidth As Double
    Private m_PrintHeight As Double

    Private m_PrintWidth_PHYSICAL As Double
    Private m_PrintHeight_PHYSICAL As Double

    Private m_MarginBounds As New Rectangle
    ''' <summary>
    ''' Here the Margins values are taken as millimetres (left 25, right 10, top 10, bottom 20), not
    ''' as the usual hundredths of an inch.
    ''' </summary>
    Private m_Margins As New Margins(25, 10, 10, 20)

    Private m_PrintDocument As PrintDocument

    Private m_InvalidPrinterException As Boolean = False
    Private m_ExceptionMessage As String = String.Empty

    Public ReadOnly Property MarginBounds() As System.Drawing.Rectangle
        Get
            Return m_MarginBounds
        End Get
    End Property

    Public Property PrintDocument() As PrintDocument
        Get
            Return m_PrintDocument
        End Get
        Set(ByVal Value As PrintDocument)
            m_PrintDocument = Value
        End Set
    End Property

    Public ReadOnly Property Margins() As Margins
        Get
            Return m_Margins
        End Get
    End Property

    Public ReadOnly Property PrintWidth_PHYSICAL() As Double
        Get
            Return m_PrintWidth_PHYSICAL
        End Get
    End Property

    Public ReadOnly Property PrintHeight_PHYSICAL() As Double
        Get
            Return m_PrintHeight_PHYSICAL
        End Get
    End Property

    Public ReadOnly Property InvalidPrinterException() As Boolean
        Get
            Return m_InvalidPrinterException
        End Get
    End Property
    Public ReadOnly Property ExceptionMessage() As String
        Get
            Return m_ExceptionMessage
        End Get
    End Property

    Public Sub SetMarginBounds(ByRef PrintDoc As PrintDocument)
        SetMarginBounds(PrintDoc, m_Margins.Left, m_Margins.Right, m_Margins.Top, m_Margins.Bottom)
    End Sub
    Public Sub SetMarginBounds(ByRef PrintDoc As PrintDocument, ByVal Left As Single, ByVal Right As Single, ByVal Top As Single, ByVal Bottom As Single)

        Dim g As Graphics
        Dim hdc As IntPtr

        ' Clears the error state first so a failure from an earlier call is not reported again.
        ' Exceptions other than InvalidPrinterException still reach the caller.
        m_InvalidPrinterException = False
        m_ExceptionMessage = String.Empty
        Try

            g = PrintDoc.PrinterSettings.CreateMeasurementGraphics
            hdc = g.GetHdc()

            m_PrintDocument = PrintDoc
            With m_Margins
                .Left = CInt(Left)
                .Right = CInt(Right)
                .Top = CInt(Top)
                .Bottom = CInt(Bottom)
            End With
            'PHYSICALOFFSETX,PHYSICALOFFSETY und HORZSIZE,VERTSIZE sind nicht identisch !

            m_OffSet_X = GetDeviceCaps(hdc, PHYSICALOFFSETX) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSX)
            m_OffSet_Y = GetDeviceCaps(hdc, PHYSICALOFFSETY) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSY)
            m_PrintWidth = GetDeviceCaps(hdc, HORZSIZE)
            m_PrintHeight = GetDeviceCaps(hdc, VERTSIZE)
            m_PrintWidth_PHYSICAL = GetDeviceCaps(hdc, PHYSICALWIDTH) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSX)
            m_PrintHeight_PHYSICAL = GetDeviceCaps(hdc, PHYSICALHEIGHT) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSY)

            ' The device context is released before the Graphics is used again or disposed.
            g.ReleaseHdc(hdc)

            g.PageUnit = GraphicsUnit.Millimeter

            ' Subtract the non-printable offset, clamping at 0. Left 25 with offset 4.23 gives X =
            ' 21. Width on A4: 210 - 25 - 10 = 175, capped by the printable width.
            If Not PrintDoc.DefaultPageSettings.Landscape Then

                ' lefttop X,Y - MarginBound in Abhängigkeit der "nicht bedruckbaren Ränder" des Druckers
                m_MarginBounds.X = CInt(Math.Max(Left - m_OffSet_X, 0))
                m_MarginBounds.Y = CInt(Math.Max(Top - m_OffSet_Y, 0))

                ' width,height von MarginBound in Abhängigkeit der "nicht bedruckbaren Ränder" des Druckers
                m_MarginBounds.Width = CInt(Math.Min(m_PrintWidth_PHYSICAL - Left - Right, m_PrintWidth))
                m_MarginBounds.Height = CInt(Math.Min(m_PrintHeight_PHYSICAL - Top - Bottom, m_PrintHeight))
            Else
                ' In landscape the axes are swapped: the top and bottom margins act along X with
                ' the physical height, and the right and left margins act along Y with the
                ' physical width.
                m_MarginBounds.X = CInt(Math.Max(Top - m_OffSet_Y, 0))
                m_MarginBounds.Y = CInt(Math.Max(Right - m_OffSet_X, 0))

                m_MarginBounds.Width = CInt(Math.Min(m_PrintHeight_PHYSICAL - Top - Bottom, m_PrintHeight))
                m_MarginBounds.Height = CInt(Math.Min(m_PrintWidth_PHYSICAL - Right - Left, m_PrintWidth))
            End If
            g.Dispose()

        Catch ex As InvalidPrinterException
            m_InvalidPrinterException = True
            m_ExceptionMessage = ex.Message
        End Try

    End Sub

    ''' <summary>
    ''' Both transforms are prepended, so points are first shifted left by the margin width plus the
    ''' left edge and right margin, then rotated by 270°, which brings the frame laid out in
    ''' landscape bounds back onto the page.
    ''' </summary>
    Public Sub Drive270(ByRef g As Graphics)
        Dim Verschiebung As Single

        g.RotateTransform(270)

        Verschiebung = -m_MarginBounds.Width - m_MarginBounds.Left - m_Margins.Right
        g.TranslateTransform(Verschiebung, 0)

    End Sub

End Class
