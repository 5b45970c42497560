''' <summary>
''' Turns millimetre margins into a drawing rectangle measured from the printer's printable origin.
''' SetMarginBounds reads the printer's device context for the printable offset, the paper size and
''' the printable size, converts pixel values to millimetres, and stores the result in MarginBounds,
''' swapping axes for landscape. Drive270 reuses the margins and bounds from that call, so it
''' belongs after a successful SetMarginBounds. Errors are not thrown: they set
''' InvalidPrinterException and ExceptionMessage.
''' </summary>
Public Class Print_PHYSICAL
    Private Const PHYSICALOFFSETX As Integer = 112
    Private Const PHYSICALOFFSETY As Integer = 113
    Private Const HORZSIZE As Integer = 4
    Private Const VERTSIZE As Integer = 6
    Private Const LOGPIXELSX As Integer = 88
    Private Const LOGPIXELSY As Integer = 90
    Private Const PHYSICALWIDTH As Integer = 110
    Private Const PHYSICALHEIGHT As Integer = 111

    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As IntPtr, ByVal nIndex As Int32) As Int32

    ''' <summary>
    ''' Distance from the paper edge to the printable area, in millimetres.
    ''' </summary>
    Private m_OffSet_X As Double
    Private m_OffSet_Y As Double
    ''' <summary>
    ''' Printable size in millimetres, taken directly because HORZSIZE and VERTSIZE already report
    ''' millimetres.
    ''' </summary>
    Private m_PrintWidth As Double
    Private m_PrintHeight As Double
    ''' <summary>
    ''' Full paper size in millimetres, exposed through the _PHYSICAL properties.
    ''' </summary>
    Private m_PrintWidth_PHYSICAL As Double
    Private m_PrintHeight_PHYSICAL As Double
    Private m_MarginBounds As New Rectangle
    ''' <summary>
    ''' Margins in millimetres in the order left, right, top, bottom. The one-argument
    ''' SetMarginBounds uses them, and the other overload overwrites them once the printer's
    ''' graphics are obtained.
    ''' </summary>
    Private m_Margins As New Printing.Margins(25, 10, 10, 20)
    Private m_PrintDocument As Printing.PrintDocument
    Private m_InvalidPrinterException As Boolean = False
    Private m_ExceptionMessage As String = String.Empty

    Public ReadOnly Property MarginBounds As Rectangle
        Get
            Return m_MarginBounds
        End Get
    End Property
    Public Property PrintDocument As Printing.PrintDocument
        Get
            Return m_PrintDocument
        End Get
        Set(value As Printing.PrintDocument)
            m_PrintDocument = value
        End Set
    End Property

    Public ReadOnly Property Margins As Printing.Margins
        Get
            Return m_Margins
        End Get
    End Property
    Public ReadOnly Property PrintWidth_PHYSICAL As Double
        Get
            Return m_PrintWidth_PHYSICAL
        End Get
    End Property
    Public ReadOnly Property PrintHeight_PHYSICAL As Double
        Get
            Return m_PrintHeight_PHYSICAL
        End Get
    End Property

    Public ReadOnly Property InvalidPrinterException As Boolean
        Get
            Return m_InvalidPrinterException
        End Get
    End Property

    Public ReadOnly Property ExceptionMessage As String
        Get
            Return m_ExceptionMessage
        End Get
    End Property
    Public Sub SetMarginBounds(ByRef PrintDoc As Printing.PrintDocument)
        SetMarginBounds(PrintDoc,
                        m_Margins.Left, m_Margins.Right, m_Margins.Top, m_Margins.Bottom)
    End Sub

    ''' <summary>
    ''' Left, Right, Top and Bottom are millimetres measured from the paper edge. They are stored in
    ''' the integer Margins, so fractions are rounded there.
    ''' </summary>
    Public Sub SetMarginBounds(ByRef PrintDoc As Printing.PrintDocument, ByVal Left As Single, ByVal Right As Single, ByVal Top As Single, ByVal Bottom As Single)

        Try
            Dim g As Graphics
            Dim hdc As IntPtr

            g = PrintDoc.PrinterSettings.CreateMeasurementGraphics
            hdc = g.GetHdc()

            m_PrintDocument = PrintDoc

            With m_Margins
                .Left = Left
                .Right = Right
                .Top = Top
                .Bottom = Bottom
            End With

            ' Device pixels divided by pixels per inch give inches, and multiplying by 25.4 gives
            ' millimetres. For example, 100 pixels at 600 dpi is 100 × 25.4 / 600 ≈ 4.23 mm.
            m_OffSet_X = GetDeviceCaps(hdc, PHYSICALOFFSETX) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSX)
            m_OffSet_Y = GetDeviceCaps(hdc, PHYSICALOFFSETY) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSY)
            m_PrintWidth = GetDeviceCaps(hdc, HORZSIZE)
            m_PrintHeight = GetDeviceCaps(hdc, VERTSIZE)

            m_PrintWidth_PHYSICAL = GetDeviceCaps(hdc, PHYSICALWIDTH) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSX)
            m_PrintHeight_PHYSICAL = GetDeviceCaps(hdc, PHYSICALHEIGHT) * 25.4 / GetDeviceCaps(hdc, LOGPIXELSY)

            ' The handle is released before the Graphics is disposed, as GetHdc requires.
            g.ReleaseHdc(hdc)
            g.PageUnit = GraphicsUnit.Millimeter
            g.Dispose()
            If Not PrintDoc.DefaultPageSettings.Landscape Then
                ' The doubles are rounded into an integer Rectangle, so bounds are whole
                ' millimetres. An offset larger than the margin clamps X or Y to 0. X and Y start at
                ' the printable area, so the offset also comes off the paper size.
                m_MarginBounds.X = Math.Max(Left - m_OffSet_X, 0)
                m_MarginBounds.Y = Math.Max(Top - m_OffSet_Y, 0)
                ' Example: A4 portrait is 210 mm wide. With a 4.23 mm offset, Left 25 and Right
                ' 10, X = 20.77, stored as 21. Width = 210 − 4.23 − 21 − 10 = 174.77, stored as
                ' 175 unless the printable width is smaller.
                m_MarginBounds.Width = Math.Min(m_PrintWidth_PHYSICAL - m_OffSet_X - m_MarginBounds.X - Right, m_PrintWidth)
                m_MarginBounds.Height = Math.Min(m_PrintHeight_PHYSICAL - m_OffSet_Y - m_MarginBounds.Y - Bottom, m_PrintHeight)
            Else
                ' The page is turned, so the top margin and Y offset feed X, and the right margin
                ' and X offset feed Y. Width and height come from the paper's height and width.
                m_MarginBounds.X = Math.Max(Top - m_OffSet_Y, 0)
                m_MarginBounds.Y = Math.Max(Right - m_OffSet_X, 0)
                m_MarginBounds.Width = Math.Min(m_PrintHeight_PHYSICAL - m_MarginBounds.X - Bottom, m_PrintHeight)
                m_MarginBounds.Height = Math.Min(m_PrintWidth_PHYSICAL - m_MarginBounds.Y - Left, m_PrintWidth)
            End If
            m_InvalidPrinterException = False

        Catch ex As Exception
            ' A later successful call clears the flag. The bounds keep their previous values.
            m_InvalidPrinterException = True
            m_ExceptionMessage = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Both transforms are prepended, so a point is translated first and then rotated. Let T =
    ''' Width + Left + right margin: a point (x, y) lands at (y, T − x), so drawn x from 0 to T runs
    ''' up the page. The transforms accumulate on g.
    ''' </summary>
    Public Sub Drive270(ByRef g As Graphics)
        g.RotateTransform(270)

        g.TranslateTransform(-m_MarginBounds.Width - m_MarginBounds.Left - m_Margins.Right, 0)
    End Sub

End Class
