' Lays out printed pages in millimetres, with a framed header and footer and a text area between
' them. Init derives the text rectangle from the printer margins, measures the row height for the
' current font and works out how many rows fit on a page. The output methods number rows
' continuously over the whole document in _Row, but they draw only the rows that fall on the page
' chosen by the Page setter. They still advance the counter for other rows, so a caller can replay
' the same output for each page. Init must run before Page is set or any output is made, since
' both depend on the row count per page. Draw paints the header and footer frame with the logo,
' headings, project address and date.
Imports System.Drawing
Imports SellaVia.Common

Public Class PageFrame

  ' Declarations
  Private _LogoBitmap As Bitmap

  ''' <summary>
  ''' Gap between the margin frame and the text area, on each side. Init subtracts it twice from the
  ''' width and twice from the height.
  ''' </summary>
  Private Const _Offset_LeftRight As Single = 10
  Private Const _Offset_TopBottom As Single = 3

  ''' <summary>
  ''' Width of the header cell on the left that holds the logo. Draw scales the logo to fit this
  ''' width minus 1.
  ''' </summary>
  Private _Logo_Width As Single

  ''' <summary>
  ''' Width of the middle header cell. Draw sets it to whatever the margin width leaves after the
  ''' logo cell and the position cell.
  ''' </summary>
  Private _BV_Width As Single
  Private _Pos_Width As Single
  Private _Date_Width As Single
  Private _Header_Height As Single
  Private _Footer_Height As Single

  ''' <summary>
  ''' Text area inside the margins, below the header and above the footer. Only Init sets it.
  ''' </summary>
  Private _ClientBounds As RectangleF
  Private _Printer As Print_PHYSICAL

  Private _Project_Heading As String
  Private _ProNr_Heading As String
  Private _Side_Heading As String
  Private _Pos_Heading As String
  Private _Date_Heading As String
  Private _FileName As String
  Private _addInfo As String
  ''' <summary>
  ''' Drawn by Draw, together with _Copyright, as one rotated line along the left margin.
  ''' </summary>
  Private _TextDALNONO_LANLADEX As String
  Private _Copyright As String
  ''' <summary>
  ''' u.a. PrNr
  ''' </summary>
  ''' <remarks></remarks>
  Private _Project As IStructureProject

  ''' <summary>
  ''' TRUE: wenn gezeichnet werden soll
  ''' FALSE: wenn nicht gezeichnet wird.
  ''' </summary>
  ''' <remarks></remarks>
  Private _Visible As Boolean

  ''' <summary>
  ''' _StartRow and _EndRow form the inclusive window of whole-document row numbers that belong to
  ''' _Page. _Row is the running row counter, starting at 1.
  ''' </summary>
  Private _Page As Integer
  Private _MaxPage As Integer
  Private _HeightRow As Single
  ''' <summary>
  ''' Rows that fit in the text area. Init computes it, and all page and row arithmetic divides by
  ''' it.
  ''' </summary>
  Private _RowsPage As Integer
  Private _Row As Integer
  Private _StartRow As Integer
  Private _EndRow As Integer
  Private _Font As Font
  Private _fString As FString

  ''' <summary>
  ''' Adobe: 0.3/0.59/0.11
  ''' </summary>
  ''' <remarks></remarks>
  Private _ColorBlackWhite As Boolean
  ''' <summary>
  ''' When set to True, each output channel becomes 0.3 R + 0.59 G + 0.11 B, which makes the logo
  ''' grey. For example, pure red (1,0,0) becomes (0.3,0.3,0.3).
  ''' </summary>
  Property ColorBlackWhite() As Boolean
    Get
      Return _ColorBlackWhite
    End Get
    Set(ByVal value As Boolean)
      ' The matrix is rebuilt only when the value actually changes.
      If _ColorBlackWhite <> value Then
        _ColorBlackWhite = value
        If value Then
          _ColorMatrix = New Imaging.ColorMatrix(New Single()() _
            {New Single() {0.3F, 0.3F, 0.3F, 0, 0}, _
             New Single() {0.59F, 0.59F, 0.59F, 0, 0}, _
             New Single() {0.11F, 0.11F, 0.11F, 0, 0}, _
             New Single() {0, 0, 0, 1, 0}, _
             New Single() {0, 0, 0, 0, 1}})
        Else
          ' A new ColorMatrix is the identity matrix, so the logo keeps its colours.
          _ColorMatrix = New Imaging.ColorMatrix
        End If
      End If
    End Set
  End Property


  ''' <summary>
  ''' Compute points: Current
  ''' </summary>
  ''' <remarks></remarks>
  Private _Current As PointF

  ''' <summary>
  ''' Origin and format passed to MeasureString when the text methods update _Current.X.
  ''' </summary>
  Private _ptf As PointF
  Private _strfmt As StringFormat
  Private _ColorMatrix As Imaging.ColorMatrix
  ''' <summary>
  ''' True until any heading setter runs. After that, all five heading getters return their own
  ''' fields instead of resource strings, including headings that were never set.
  ''' </summary>
  Private _useResources As Boolean

  ''' <summary>
  ''' Frame sizes in mm: header 30, footer 20, logo cell 40 wide.
  ''' </summary>
  Public Sub New()
    _Visible = True
    _Logo_Width = 40
    _Header_Height = 30
    _Footer_Height = 20
    ' The position cell at the top right is 40 wide; Draw splits its upper half into two cells.
    ' The date cell at the right of the footer is 30 wide.
    _Pos_Width = 40
    _Date_Width = 30
    _fString = New FString
    ' Starts with the identity matrix, so the logo prints in colour until ColorBlackWhite is set
    ' to True.
    _ColorMatrix = New Imaging.ColorMatrix
    _useResources = True
    _addInfo = ""
  End Sub

  Public ReadOnly Property ClientBound() As RectangleF
    Get
      Return _ClientBounds
    End Get
  End Property

  Public Property LogoBitmap() As Bitmap
    Get
      Return _LogoBitmap
    End Get
    Set(ByVal value As Bitmap)
      _LogoBitmap = value
    End Set
  End Property

  Public Property Data_Project() As IStructureProject
    Get
      Return _Project
    End Get
    Set(ByVal value As IStructureProject)
      _Project = value
    End Set
  End Property

  Public Property FileName() As String
    Get
      Return _FileName
    End Get
    Set(ByVal value As String)
      _FileName = value
    End Set
  End Property

  ''' <summary>
  ''' PageFrame Property Page 
  ''' </summary>
  ''' <value></value>
  ''' <remarks>
  ''' Property Set: Computation of _StartRow und _EndRow
  ''' Initialize _Row an Start Page for Textoutput
  ''' </remarks>
  Public Property Page() As Integer
    Get
      Return _Page
    End Get
    Set(ByVal value As Integer)
      _Page = value
      ' With 50 rows per page, page 2 gives rows 51 to 100. _Row goes back to 1 so the caller
      ' replays its output from the start, and only rows 51 to 100 are drawn.
      _StartRow = (_Page - 1) * _RowsPage + 1
      _EndRow = _Page * _RowsPage
      _Row = 1
    End Set
  End Property
  ''' <summary>
  ''' PageFrame Function PageOfRow() Berechnet die Seitennummer welche aufgrund der RowNr berechnet wird.
  ''' </summary>
  ''' <param name="Row">
  ''' Integer: Rownumber
  ''' </param>
  ''' <value></value>
  ''' <returns>Integer: Pagenumber</returns>
  ''' <remarks></remarks>
  Default Public ReadOnly Property PageOfRow(ByVal Row As Integer) As Integer
    Get
      ' Rounds Row / _RowsPage up to a whole page. With 50 rows per page, row 100 gives 2 with no
      ' remainder, and row 101 gives 2, then 3 because 2.02 - 2 > 0. Row 0 gives page 0.
      Dim iPage As Integer = Row \ _RowsPage
      If Row / _RowsPage - iPage > 0 Then
        iPage = iPage + 1
      End If
      Return iPage
    End Get
  End Property


  ''' <summary>
  ''' PageFrame Property RowOfPage Ermittelt den Zeilenindex innerhalb einer Seite.<br/>
  ''' </summary>
  ''' <returns>Integer: gültige Zeilennummer</returns>
  ''' <remarks>
  ''' Die Zeilennummer ist von 1 bis zur max. Zeilennumer auf einer Seite.
  ''' </remarks>
  Public ReadOnly Property RowOfPage() As Integer
    Get
      ' With 50 rows per page, row 51 gives 1 and row 100 gives 50.
      Return _Row - ((_Row - 1) \ _RowsPage) * _RowsPage
    End Get
  End Property

  ''' <summary>
  ''' Addidional Project Info on Page Heading<br/>
  ''' Default=""
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property AddInfo() As String
    Get
      Return _addInfo
    End Get
    Set(ByVal value As String)
      _addInfo = value
    End Set
  End Property

  ''' <summary>
  ''' Current Row 
  ''' </summary>
  ''' <value>Integer</value>
  ''' <returns>Integer: Current Row</returns>
  ''' <remarks>
  ''' Property Row
  ''' </remarks>
  Public Property Row() As Integer
    Get
      Return _Row
    End Get
    Set(ByVal value As Integer)
      _Row = value
    End Set
  End Property

  Public ReadOnly Property HeightRow() As Single
    Get
      Return _HeightRow
    End Get
  End Property

  Public Property Font() As Font
    Get
      Return _Font
    End Get
    Set(ByVal value As Font)
      _Font = value
    End Set
  End Property


  Public ReadOnly Property Current() As PointF
    Get
      ' Y is taken from the row's position within its own page. Row 51 with 50 rows per page
      ' counts as 1, so Y = Top + one row height, the lower edge of the row that OutTextRow draws
      ' at Top.
      _Current.Y = _ClientBounds.Top + (_Row - ((_Row - 1) \ _RowsPage) * _RowsPage) * _HeightRow
      Return _Current
    End Get
  End Property

  Public Property TextDALNONO_LANLADEX() As String
    Get
      Return _TextDALNONO_LANLADEX
    End Get
    Set(ByVal value As String)
      _TextDALNONO_LANLADEX = value
    End Set
  End Property


  Public Property Project_Heading() As String
    Get
      ' Resource text is returned until some heading setter has turned _useResources off.
      If _useResources Then
        Return My.Resources.Development
      Else
        Return _Project_Heading
      End If
    End Get
    Set(ByVal value As String)
      _Project_Heading = value
      _useResources = False
    End Set
  End Property

  Public Property ProNr_Heading() As String
    Get
      If _useResources Then
        Return My.Resources.ProNr
      Else
        Return _ProNr_Heading
      End If
    End Get
    Set(ByVal value As String)
      _ProNr_Heading = value
      _useResources = False
    End Set
  End Property

  Public Property Side_Heading() As String
    Get
      If _useResources Then
        Return My.Resources.Side
      Else
        Return _Side_Heading
      End If
    End Get
    Set(ByVal value As String)
      _Side_Heading = value
      _useResources = False
    End Set
  End Property

  Public Property Pos_Heading() As String
    Get
      If _useResources Then
        Return My.Resources.Pos
      Else
        Return _Pos_Heading
      End If
    End Get
    Set(ByVal value As String)
      _Pos_Heading = value
      _useResources = False
    End Set
  End Property

  Public Property Date_Heading() As String
    Get
      If _useResources Then
        Return My.Resources.DateText
      Else
        Return _Date_Heading
      End If
    End Get
    Set(ByVal value As String)
      _Date_Heading = value
      _useResources = False
    End Set
  End Property

  ''' <summary>
  ''' Reuses the printer stored by an earlier Init call, so that call must come first.
  ''' </summary>
  Public Sub Init(ByVal MainFont As Font)
    _Font = MainFont
    Init(_Printer)
  End Sub

  Public Sub Init(ByVal Printer As Print_PHYSICAL, ByVal MainFont As Font)
    _Font = MainFont
    Init(Printer)
  End Sub

  Public Sub Init(ByVal Printer As Print_PHYSICAL)
    _Printer = Printer
    Dim g As Graphics

    Dim marginBounds As Rectangle = _Printer.MarginBounds

    ' With a margin top of 20 and a margin height of 257, the text area starts at 20 + 30 + 3 = 53
    ' and is 257 - 30 - 20 - 6 = 201 high.
    _ClientBounds.X = marginBounds.Left + _Offset_LeftRight
    _ClientBounds.Y = marginBounds.Top + _Header_Height + _Offset_TopBottom
    _ClientBounds.Width = marginBounds.Width - 2 * _Offset_LeftRight
    _ClientBounds.Height = marginBounds.Height - _Header_Height - _Footer_Height - 2 * _Offset_TopBottom

    ' Measures on the printer's graphics in millimetres, so the row height uses the same units as
    ' the margins. The height of "ABC" serves as the height of one row.
    g = _Printer.PrintDocument.PrinterSettings.CreateMeasurementGraphics()
    g.PageUnit = GraphicsUnit.Millimeter
    g.PageScale = 1
    _HeightRow = g.MeasureString("ABC", _Font).Height
    g.Dispose()
    ' Int drops the partial row at the bottom. With a height of 201 and rows 4.2 high, 47.86
    ' becomes 47 rows.
    _RowsPage = Int(_ClientBounds.Height / _HeightRow)

  End Sub

  Private Function IsPage() As Boolean
    ' Inclusive on both ends. Output methods draw only when this is True, but they still advance
    ' _Row.
    Return (_Row >= _StartRow) And (_Row <= _EndRow)
  End Function

  Public Function RowDistanceToPageEnd() As Integer
    ' Counts the rows left to the end of the current page. With 50 rows per page, row 30 gives 20,
    ' row 50 gives 0 and row 51 gives 49.
    Dim iPage As Integer = Int(_Row / _RowsPage)
    If _Row / _RowsPage - iPage > 0 Then
      iPage += 1
    End If
    Return iPage * _RowsPage - _Row
  End Function

  ''' <summary>
  ''' Advances one row unless _Row is already the first row of its page. This keeps a line feed from
  ''' leaving an empty top row after a page change.
  ''' </summary>
  Public Sub OutTextRow()
    ' Berechnen der aktuell letzten Zeile == NeueRow durch Seitenwechsel
    Dim iPage As Integer = Int(_Row / _RowsPage)
    If _Row / _RowsPage - iPage > 0 Then
      iPage += 1
    End If
    'Nur Newline "durchführen" wenn nicht bereits User NewLine() benutzt hat.
    If _Row - _RowsPage * (iPage - 1) > 1 Then
      ' With 50 rows per page, row 51 gives page 2 and 51 - 50 = 1, so the row stays. Row 52 gives
      ' 2 > 1 and moves on to 53. Row 1 also stays.
      _Row += 1
    End If
  End Sub

  Public Sub OutTextRow(ByVal nLF As Integer)
    ' A count of zero or less does nothing.
    For i As Integer = 1 To nLF
      OutTextRow()
    Next
  End Sub

  Public Sub OutTextRow(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean)
    If IsPage() Then
      ' The y position comes from the row's offset from the first row of the page. _Current.X
      ' records where the text ends, so later output can continue on the same line.
      g.DrawString(Text, _Font, Brushes.Black, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
      _Current.X = _ClientBounds.Left + g.MeasureString(Text, _Font, _ptf, _strfmt).Width
    End If
    ' With CrLf False the row stays, and the next call draws on the same row.
    If CrLf Then
      _Row += 1
    End If
  End Sub

  Public Sub OutTextRow(ByVal g As Graphics, ByVal Text As String)
    OutTextRow(g, Text, True)
  End Sub

  Public Sub OutTextRow(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String)
    OutTextRow(g, x, Row, Text, True)
  End Sub

  Public Sub OutTextRow(ByVal g As Graphics, ByVal x As Single, ByVal Row As Integer, ByVal Text As String, ByVal CrLf As Boolean)
    If IsPage() Then
      ' The Row argument only sets the vertical position. Whether anything is drawn, and which
      ' counter advances, still depend on _Row.
      g.DrawString(Text, _Font, Brushes.Black, x, _ClientBounds.Top + (Row - _StartRow) * _HeightRow)
      _Current.X = x + g.MeasureString(Text, _Font, _ptf, _strfmt).Width
    End If
    If CrLf Then
      _Row = _Row + 1
    End If
  End Sub

  Public Sub LineRow(ByVal g As Graphics)
    LineRow(g, 0, _ClientBounds.Width, True)
  End Sub

  Public Sub LineRow(ByVal g As Graphics, ByVal CrLf As Boolean)
    LineRow(g, 0, _ClientBounds.Width, CrLf)
  End Sub

  ''' <summary>
  ''' LineRow(g,x,length,CrLf)
  ''' </summary>
  ''' <param name="g">Graphic Object</param>
  ''' <param name="x">Relative to client area margins in mm</param>
  ''' <param name="length">of the line in mm</param>
  ''' <param name="CrLf">Next Row yes | no</param>
  ''' <remarks>new 26.11.2009</remarks>
  Public Sub LineRow(ByVal g As Graphics, ByVal x As Single, ByVal length As Single, ByVal CrLf As Boolean)
    If IsPage() Then
      Dim y As Single
      ' Adding half a row height puts the line through the middle of the row.
      y = _ClientBounds.Top + (Row - _StartRow) * _HeightRow + 0.5F * _HeightRow
      ' Pen width is in the current page units, which are millimetres when Draw or Init has set
      ' them.
      Using p As New Pen(Color.Black, 0.25)
        g.DrawLine(p, _ClientBounds.Left + x, y, _ClientBounds.Left + x + length, y)
      End Using
      _Current.X = x + length
    End If
    If CrLf Then
      _Row = _Row + 1
    End If
  End Sub

  ''' <summary>
  ''' LineRow(g, penWidth, penDashStyle, penColor)
  ''' </summary>
  ''' <param name="g"></param>
  ''' <param name="penWidth"></param>
  ''' <param name="penDashStyle"></param>
  ''' <param name="penColor"></param>
  ''' <remarks></remarks>
  Public Sub LineRow(ByVal g As Graphics, ByVal penWidth As Single, ByVal penDashStyle As Drawing2D.DashStyle, ByVal penColor As Color)
    LineRow(g, penWidth, penDashStyle, penColor, 0, _ClientBounds.Width, True)
  End Sub

  ''' <summary>
  ''' LineRow(g,penWidth, penDashStyle, penColor,x, length, CrLf)
  ''' </summary>
  ''' <param name="g"></param>
  ''' <param name="penWidth"></param>
  ''' <param name="penDashStyle"></param>
  ''' <param name="penColor"></param>
  ''' <param name="x"></param>
  ''' <param name="length"></param>
  ''' <param name="CrLf"></param>
  ''' <remarks></remarks>
  Public Sub LineRow(ByVal g As Graphics, ByVal penWidth As Single, ByVal penDashStyle As Drawing2D.DashStyle, ByVal penColor As Color, ByVal x As Single, ByVal length As Single, ByVal CrLf As Boolean)
    If IsPage() Then
      Dim y As Single
      ' Same vertical placement as the plain LineRow, but the caller chooses the pen width, dash
      ' style and colour.
      y = _ClientBounds.Top + (Row - _StartRow) * _HeightRow + 0.5F * _HeightRow
      Using p As New Pen(penColor, penWidth)
        p.DashStyle = penDashStyle
        g.DrawLine(p, _ClientBounds.Left + x, y, _ClientBounds.Left + x + length, y)
      End Using
      _Current.X = x + length
    End If
    If CrLf Then
      _Row = _Row + 1
    End If
  End Sub

#Region "FString Print"
  ''' <summary>
  ''' Formatted output!
  ''' </summary>
  ''' <param name="g"></param>
  ''' <param name="Text"></param>
  ''' <param name="CrLf"></param>
  ''' <remarks>
  ''' Use: HPGL Beschriften, Druck Tabelle in welcome.vb
  ''' </remarks>
  Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean)
    If IsPage() Then
      ' FString draws the formatted text. TextWidth, read after drawing, gives the end position
      ' for _Current.X.
      _fString.Draw(Text, g, _Font, Brushes.Black, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
      _Current.X = _ClientBounds.Left + _fString.TextWidth
    End If
    If CrLf Then
      _Row = _Row + 1
    End If
  End Sub

  Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String)
    OutTextRowf(g, Text, True)
  End Sub

  Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal FontColor As Color)
    OutTextRowf(g, Text, True, FontColor)
  End Sub

  Public Sub OutTextRowf(ByVal g As Graphics, ByVal Text As String, ByVal CrLf As Boolean, ByVal FontColor As Color)
    If IsPage() Then
      ' A brush is made for this one colour and released right after drawing.
      Using b As New SolidBrush(FontColor)
        _fString.Draw(Text, g, _Font, b, _ClientBounds.Left, _ClientBounds.Top + (_Row - _StartRow) * _HeightRow)
      End Using
      _Current.X = _ClientBounds.Left + _fString.TextWidth
    End If
    If CrLf Then
      _Row = _Row + 1
    End If
  End Sub

  Public Sub OutTextMultiRowf(ByVal g As Graphics, ByVal text As String)
    ' "{0}" prints each wrapped line unchanged.
    OutTextMultiRowf(g, text, "{0}")
  End Sub

  Public Sub OutTextMultiRowf(ByVal g As Graphics, ByVal text As String, ByVal format As String)
    ' Empty or missing text only moves to the next row, with the same rule that keeps the first
    ' row of a page.
    If text Is Nothing OrElse text.Length = 0 Then
      OutTextRow()
    Else
      Dim words As String() = text.Split(" "c)
      Dim row As String = words(0)
      ' Estimates a limit in characters: the text width divided by the width of a ten-letter
      ' sample, times 10. A width of 180 and a sample 18 wide give 100 characters.
      Dim maxwidth As Integer = CInt(ClientBound.Width / g.MeasureString("abcdefghij", Font).Width * _Offset_LeftRight)
      ' Formats containing BOLD get 8 fewer characters per line.
      If format.Contains("BOLD") Then
        maxwidth = maxwidth - 8
      End If
      For i As Integer = 1 To words.Length - 1
        ' A word is added while the combined length stays under the limit, not counting the space.
        ' It is also added when the line is empty, so a word longer than the limit gets a line of
        ' its own.
        If row.Length + words(i).Length < maxwidth OrElse row = String.Empty Then
          If row <> String.Empty Then
            row &= " "
          End If
          row &= words(i)
        Else
          ' Prints the full line, empties it, and steps i back so the same word starts the next
          ' line. The line is then empty, so that word is accepted and the loop cannot repeat
          ' forever.
          OutTextRowf(g, String.Format(format, row))
          row = String.Empty
          i -= 1
        End If
      Next
      ' Prints whatever is left, including a lone first word when the text has no spaces.
      OutTextRowf(g, String.Format(format, row))
    End If
  End Sub
#End Region

  ''' <summary>
  ''' PageFrame Method NewPage()
  ''' </summary>
  ''' <remarks>
  ''' Berechnet die nächste Pagenumber und setzt das Caption in die erste Zeile.
  ''' </remarks>
  Public Sub NewPage()
    ' Moves _Row to the first row of the next page. With 50 rows per page, rows 30 and 50 go to
    ' 51, row 51 goes to 101, and row 0 goes to 1.
    Dim iPage As Integer = Int(_Row / _RowsPage)
    If _Row / _RowsPage - iPage > 0 Then
      iPage += 1
    End If
    _Row = iPage * _RowsPage + 1
    _Current.Y = _ClientBounds.Top
  End Sub

  Public Sub Draw(ByVal g As Graphics)
    Draw(g, "", "")
  End Sub

  Public Sub Draw(ByVal g As Graphics, ByVal side As String)
    Draw(g, side, "")
  End Sub

  Public Sub Draw(ByVal g As Graphics, ByVal Side As String, ByVal Position As String)
    If _Visible Then

      Dim f As New Font("Arial", 8)
      Dim gs As Drawing2D.GraphicsState
      ' All frame coordinates below, including the margin bounds, are treated as millimetres.
      g.PageUnit = GraphicsUnit.Millimeter
      g.PageScale = 1


      Dim framePen As New Pen(Color.Black, 0.2)


      'Landscape Font+String+Rect drehen
      gs = g.Save()
      ' For landscape output the printer object rotates the graphics before the frame is drawn.
      ' The state saved just before is restored afterwards.
      If _Printer.PrintDocument.DefaultPageSettings.Landscape Then
        _Printer.Drive270(g)
      End If

      Dim rect As RectangleF
      Dim marginBounds As Rectangle = _Printer.MarginBounds

      Dim bmpHeight, bmpWidth As Single
      Dim factor As Single

      'Berechnung des Faktors
      bmpWidth = _LogoBitmap.Width / _LogoBitmap.HorizontalResolution * 25.4
      bmpHeight = _LogoBitmap.Height / _LogoBitmap.VerticalResolution * 25.4

      ' Takes the smaller scale so the logo fits the cell with 1 mm to spare. For the example,
      ' min(39 / 50.8, 29 / 25.4) = 0.768.
      factor = Math.Min(((_Logo_Width - 1) / bmpWidth), ((_Header_Height - 1) / bmpHeight))

      ' The example becomes 39 x 19.5 mm and is centred in the logo cell. The target Rectangle
      ' holds whole numbers, so its position and size are rounded.
      bmpWidth = bmpWidth * factor
      bmpHeight = bmpHeight * factor

      'Berechnung des Rechtecks zum Zeichnen
      Dim ZielRec As New Rectangle( _
          marginBounds.Left + (_Logo_Width - bmpWidth) / 2, marginBounds.Top + (_Header_Height - bmpHeight) / 2, _
          bmpWidth, bmpHeight)

      'Monochrom oder Farbig
      Dim ia As New Imaging.ImageAttributes
      ' The matrix chosen by ColorBlackWhite decides whether the logo prints in colour or grey.
      ia.SetColorMatrix(_ColorMatrix)

      'Bitmap zeichnen (jpg oder bmp)
      g.DrawImage(_LogoBitmap, ZielRec, 0, 0, _LogoBitmap.Width, _LogoBitmap.Height, GraphicsUnit.Pixel, ia)

      'PrintMargin
      g.DrawRectangle(framePen, _Printer.MarginBounds)
      'PrintFooterFileName
      g.DrawString(_FileName, f, Brushes.Black, marginBounds.Left, marginBounds.Top + marginBounds.Height)

      'BreiteBlaueVertikale = restliche Breite
      _BV_Width = (marginBounds.Width - _Logo_Width - _Pos_Width)
      'Heading Rechteck bis unterer Rand des Kopfes
      Dim left As PointF = New PointF(marginBounds.Left, marginBounds.Top + _Header_Height)
      ' The bottom edge of the header, across the full margin width.
      Dim right As PointF = New PointF(left.X + marginBounds.Width, left.Y)
      'untere Randlinie
      g.DrawLine(framePen, left, right)

      left.X = left.X + _Logo_Width
      left.Y = marginBounds.Top
      right.X = left.X
      'Linie nach dem Logo bis unterer Rand Header
      g.DrawLine(framePen, left, right)

      ' Divider between the middle cell and the position cell, from the top down to the header's
      ' bottom edge.
      left.X = left.X + _BV_Width
      right.X = left.X
      'Blaue Vertikale Linie bis unterer Rand Header
      g.DrawLine(framePen, left, right)

      ' Horizontal line across the position cell at half the header height; with a header of 30 it
      ' lies 15 below the top.
      left.Y = left.Y + _Header_Height / 2
      right.X = right.X + _Pos_Width
      right.Y = left.Y
      'Horizontale Linie Pos/Jahr
      g.DrawLine(framePen, left, right)

      ' right.Y still holds the half height, so this divider runs only through the upper half of
      ' the position cell.
      left.X = left.X + _Pos_Width / 2
      left.Y = marginBounds.Top
      right.X = left.X
      'Linie nach Pos bis unterer Rand
      g.DrawLine(framePen, left, right)


      left.X = marginBounds.Left
      ' Top edge of the footer, across the full margin width.
      left.Y = marginBounds.Top + marginBounds.Height - _Footer_Height
      right.X = left.X + marginBounds.Width
      right.Y = left.Y
      'Horizontale Linie oberer Rand Footer
      g.DrawLine(framePen, left, right)

      ' Divider for the date cell, 30 in from the right edge, running down to the bottom of the
      ' footer.
      left.X = left.X + marginBounds.Width - _Date_Width
      right.X = left.X
      right.Y = left.Y + _Footer_Height
      'Vertikale Linie nach Adresse/Datum/Blatt bis unterer Rand Footer
      g.DrawLine(framePen, left, right)


      'Font für Heading und Abständebestimmung
      Dim sizef As SizeF = g.MeasureString("ABC", f)
      ' Middle header cell, inset by 1 on each side. The clip cuts off text that would spill into
      ' the next cell.
      rect.X = marginBounds.Left + _Logo_Width + 1
      rect.Y = marginBounds.Top + 1
      rect.Width = _BV_Width - 2
      rect.Height = _Header_Height - 2
      'Client <-- Außerhalb Headingtext machen
      g.SetClip(rect)
      g.DrawString(Project_Heading, f, Brushes.Black, rect.X, rect.Y)
      If Not _Project Is Nothing Then
        g.DrawString(_Project.Adr(0), f, Brushes.Black, rect.X, rect.Y + sizef.Height)
        g.DrawString(_Project.Adr(1), f, Brushes.Black, rect.X, rect.Y + 2 * sizef.Height)
        g.DrawString(_Project.Adr(2), f, Brushes.Black, rect.X, rect.Y + 3 * sizef.Height)
      End If
      g.DrawString(_addInfo, f, Brushes.Black, rect.X, rect.Y + 4 * sizef.Height)
      ' Upper-left half of the position cell, for the project number.
      rect.X = rect.X + _BV_Width
      rect.Width = _Pos_Width / 2 - 2
      rect.Height = _Header_Height / 2 - 2
      g.SetClip(rect)
      g.DrawString(ProNr_Heading, f, Brushes.Black, rect.X, rect.Y)
      If Not _Project Is Nothing Then
        g.DrawString(_Project.PrNr, f, Brushes.Black, rect.X, rect.Y + sizef.Height)
      End If

      ' Upper-right half of the position cell, for the page text passed in as Side.
      rect.X = rect.X + _Pos_Width / 2
      g.SetClip(rect)
      g.DrawString(Side_Heading, f, Brushes.Black, rect.X, rect.Y)
      g.DrawString(Side, f, Brushes.Black, rect.X, rect.Y + sizef.Height)

      ' Lower half of the position cell at full width, for the Position text.
      rect.X = rect.X - _Pos_Width / 2
      rect.Y = rect.Y + _Header_Height / 2
      rect.Width = _Pos_Width - 2

      g.SetClip(rect)
      g.DrawString(Pos_Heading, f, Brushes.Black, rect.X, rect.Y)
      g.DrawString(Position, f, Brushes.Black, rect.X, rect.Y + sizef.Height)

      rect.X = marginBounds.Left + 1
      rect.Y = marginBounds.Top + marginBounds.Height - _Footer_Height + 1
      rect.Width = marginBounds.Width - _Date_Width - 2
      rect.Height = _Footer_Height - 2
      g.SetClip(rect)
      If Not _Project Is Nothing Then
        g.DrawString(_Project.Adr(3), f, Brushes.Black, rect.X, rect.Y)
        g.DrawString(_Project.Adr(4), f, Brushes.Black, rect.X, rect.Y + sizef.Height)
      End If

      rect.X = rect.X + marginBounds.Width - _Date_Width
      rect.Width = _Date_Width - 2
      g.SetClip(rect)
      g.DrawString(Date_Heading, f, Brushes.Black, rect.X, rect.Y)
      ' The date cell prints today's date in the short date format.
      g.DrawString(Date.Now.ToShortDateString, f, Brushes.Black, rect.X, rect.Y + sizef.Height)
      '---- End Landscape

      g.Restore(gs)
      ' Restoring first also drops any landscape rotation. The text is then turned 90 degrees
      ' counter-clockwise at the top of the footer, one text height left of the margin, so it runs
      ' upward along the outside of the frame.
      gs = g.Save()

      g.TranslateTransform(marginBounds.Left - g.MeasureString("ABC", f).Height, marginBounds.Top + marginBounds.Height - _Footer_Height)
      g.RotateTransform(-90)
      g.DrawString(_TextDALNONO_LANLADEX & _Copyright, f, Brushes.Black, 0, 0)
      g.Restore(gs)
      f.Dispose()
      framePen.Dispose()
      ia.Dispose()


    End If
  End Sub

  Public Sub SetRowAtCurrentY(ByVal Y As Double)
    ' Keeps the page base and adds the rows below Top. With 50 rows per page, row 60 (or 100),
    ' Top 20, row height 4 and Y 41: 50 + Int(21 / 4) + 1 = 56. A Y above Top gives the first
    ' row of that base.
    _Row = (Int((_Row - 1) / _RowsPage) * _RowsPage) + Int(Math.Max(0, Y - _ClientBounds.Top) / _HeightRow) + 1

  End Sub

End Class
