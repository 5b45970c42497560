''' <summary>
''' Lays out and paints a grid table onto a GDI+ Graphics surface, with shaded fixed rows and
''' columns, optional merged title bands above the first row, and text placed into cells. Row
''' heights and column widths live in two ArrayLists whose capacities, set by Rows and Cols, bound
''' which indexes can be written; Width and Height are kept as their sums. Init must run first, then
''' any AddHeadColCombine calls, then Draw, and only then TextMatrix, fTextMatrix or SelectRow,
''' because Draw takes the band height off row 0 and the other methods locate cells by summing the
''' stored sizes plus the band height.
''' </summary>
Public Class Table
    ' Table property
    Private _Font As Font = New Font("Arial", 10)
    Private _Left As Single
    Private _Top As Single
    ''' <summary>
    ''' Row and column counts; the setters keep both at 1 or more.
    ''' </summary>
    Private _Rows As Integer = 2
    Private _Cols As Integer = 2
    ''' <summary>
    ''' Rows above FixedRows and columns left of FixedCols are filled with ColorFixed by Draw.
    ''' </summary>
    Private _FixedRows As Integer = 1
    Private _FixedCols As Integer = 1
    Private _LineWidth As Single = 1
    ''' <summary>
    ''' Per-row heights and per-column widths as boxed Singles; Capacity, not Count, limits which
    ''' indexes the RowHeight and ColWidth setters accept.
    ''' </summary>
    Private _RowHeight As ArrayList = New ArrayList
    Private _ColWidth As ArrayList = New ArrayList
    ''' <summary>
    ''' Height of the merged-title band drawn above row 0 whenever any band exists.
    ''' </summary>
    Private _HeadColCombineHeight As Single = 5
    ''' <summary>
    ''' Total size; the RowHeight and ColWidth setters recompute these as sums, while Init sets them
    ''' directly and divides them out.
    ''' </summary>
    Private _Height As Single
    Private _Width As Single
    Private _ColorFixed As Drawing.Color = Drawing.Color.LightGray
    Private _ColorHeadColCombine As Drawing.Color = Drawing.Color.White

    ''' <summary>
    ''' Only TextMatrix rotates text by this; fTextMatrix ignores it.
    ''' </summary>
    Private _AlignText As eAlignText = eAlignText.LeftToRight
    ''' <summary>
    ''' Used for cell text and band titles; Init resets it to centre both ways, and fTextMatrix
    ''' reads only its horizontal alignment.
    ''' </summary>
    Private _StringFormat As StringFormat = New StringFormat
    Private _HeadColCombineList As ArrayList = New ArrayList
    ' True once Draw has taken the merged-title band off row 0; setting Rows (and so Init) clears it.
    Private _HeadColCombineTaken As Boolean = False
    ' Table option
    Private _OptimizedForFax As Boolean = False
    Private _ColorBlackWhite As Boolean = False

    ' Table enumeration
    Public Enum eAlignText
        LeftToRight
        TopToBottom
        BottomToTop
    End Enum

#Region "Property set/get"
    Public Property ColorBlackWhite() As Boolean
        Get
            Return _ColorBlackWhite
        End Get
        Set(ByVal Value As Boolean)
            _ColorBlackWhite = Value
        End Set
    End Property
    Public Property OptimizedForFax() As Boolean
        Get
            Return _OptimizedForFax
        End Get
        Set(ByVal Value As Boolean)
            _OptimizedForFax = Value
        End Set
    End Property
    Public Property Left() As Single
        Get
            Return _Left
        End Get
        Set(ByVal Value As Single)
            _Left = Value
        End Set
    End Property
    Public Property Top() As Single
        Get
            Return _Top
        End Get
        Set(ByVal Value As Single)
            _Top = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting Rows drops every stored height, so heights must be given again through Init or the
    ''' RowHeight indexer before Draw, which reads one height per row.
    ''' </summary>
    Public Property Rows() As Integer
        Get
            Return Me._Rows
        End Get
        Set(ByVal Value As Integer)
            ' Init Rows Height
            Me._RowHeight.Clear()
            ' At least one line
            Me._Rows = Math.Max(Value, 1)
            ' Capacity takes the unclamped value and bounds the heights the indexer can write.
            _RowHeight.Capacity = Value
            ' Heights were just cleared, so the next Draw must take the band height off the new
            ' row 0 again.
            Me._HeadColCombineTaken = False
        End Set
    End Property
    Public Property Cols() As Integer
        Get
            Return Me._Cols
        End Get
        Set(ByVal Value As Integer)
            ' At least one line
            Me._Cols = Math.Max(Value, 1)
            ' Unlike Rows, this setter keeps the existing column widths: those beyond the new count
            ' are dropped and new columns get width 0. Init clears them first and adds its own.
            If _ColWidth.Count > Me._Cols Then _ColWidth.RemoveRange(Me._Cols, _ColWidth.Count - Me._Cols)
            _ColWidth.Capacity = Me._Cols
            ' Padding only happens when widths already exist, so an empty list stays empty and
            ' ColWidth reads 0 for every column.
            While _ColWidth.Count > 0 And _ColWidth.Count < Me._Cols
                _ColWidth.Add(0.0F)
            End While
        End Set
    End Property
    Public Property FixedRows() As Integer
        Get
            Return Me._FixedRows
        End Get
        Set(ByVal Value As Integer)
            Me._FixedRows = Math.Max(Value, 0)
        End Set
    End Property
    Public Property FixedCols() As Integer
        Get
            Return Me._FixedCols
        End Get
        Set(ByVal Value As Integer)
            Me._FixedCols = Math.Max(Value, 0)
        End Set
    End Property
    Public Property Height() As Single
        Get
            Return Me._Height
        End Get
        Set(ByVal Value As Single)
            Me._Height = Value
        End Set
    End Property
    Public Property Width() As Single
        Get
            Return _Width
        End Get
        Set(ByVal Value As Single)
            Me._Width = Value
        End Set
    End Property
    Public Property ColorFixed() As Drawing.Color
        Get
            Return Me._ColorFixed
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._ColorFixed = Value
        End Set
    End Property
    Public Property Font() As Font
        Get
            Return Me._Font
        End Get
        Set(ByVal Value As Font)
            Me._Font = Value
        End Set
    End Property
    ''' <summary>
    ''' Heights not yet filled read as 0. Indexes at or beyond the list capacity are ignored on
    ''' write; below it, a write fills the rows before it with 0.
    ''' </summary>
    Default Public Property RowHeight(ByVal Index As Integer) As Single
        Get
            If Index < _RowHeight.Count Then
                Return CSng(_RowHeight(Index))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Single)
            If Index < _RowHeight.Capacity Then
                While _RowHeight.Count <= Index
                    _RowHeight.Add(0.0F)
                End While
                _RowHeight(Index) = Value
                ' This insure to recalculate height when modification
                Me._Height = 0
                ' Example: heights 10 and 20 with capacity 4; writing 5 at index 3 pads index 2
                ' with 0 and leaves Height at 35.
                For r As Integer = 0 To _RowHeight.Count - 1
                    Me._Height += CSng(_RowHeight(r))
                Next
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same rules as RowHeight, keyed to columns and Width.
    ''' </summary>
    Public Property ColWidth(ByVal Index As Integer) As Single
        Get
            If Index < _ColWidth.Count Then
                Return CSng(_ColWidth(Index))
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Single)
            If Index < _ColWidth.Capacity Then
                While _ColWidth.Count <= Index
                    _ColWidth.Add(0.0F)
                End While
                _ColWidth(Index) = Value
                ' This insure to recalculate width when modification
                Me._Width = 0
                For r As Integer = 0 To _ColWidth.Count - 1
                    Me._Width += CSng(_ColWidth(r))
                Next
            End If
        End Set

    End Property
    Public Property AlignText() As eAlignText
        Get
            Return _AlignText
        End Get
        Set(ByVal Value As eAlignText)
            _AlignText = Value
        End Set
    End Property
    Public Property StrFormat() As StringFormat
        Get
            Return _StringFormat
        End Get
        Set(ByVal Value As StringFormat)
            _StringFormat = Value
        End Set
    End Property
    Public Property LineWidth() As Single
        Get
            Return Me._LineWidth
        End Get
        Set(ByVal Value As Single)
            Me._LineWidth = Value
        End Set
    End Property
    Public Property HeadColCombineHeight() As Single
        Get
            Return Me._HeadColCombineHeight
        End Get
        Set(ByVal Value As Single)
            Me._HeadColCombineHeight = Value
        End Set
    End Property
    Public Property ColorHeadColCombine() As Drawing.Color
        Get
            Return Me._ColorHeadColCombine
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me._ColorHeadColCombine = Value
        End Set
    End Property
#End Region

#Region "Member functions"
    ''' <summary>
    ''' Sets position and size, resets rows, columns and merged titles, and splits Width and Height
    ''' evenly: Width 300 over 3 columns gives each 100. Because the counts are already clamped,
    ''' passing 0 rows or columns still divides by 1.
    ''' </summary>
    Public Sub Init(ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single, ByVal Cols As Integer, ByVal Rows As Integer)
        Me._RowHeight.Clear()
        Me._ColWidth.Clear()

        Me._HeadColCombineList.Clear()

        Me._Left = Left
        Me._Top = Top
        Me._Width = Width
        Me._Height = Height
        ' Rows goes before the heights are added because its setter clears them; Cols finds the
        ' list empty here and adds nothing.
        Me.Rows = Rows
        Me.Cols = Cols

        Me._RowHeight.Add(Me._Height / Me._Rows)

        Me._ColWidth.Add(Me._Width / Me._Cols)

        For r As Integer = 1 To Me._Rows - 1
            Me._RowHeight.Add(Me._RowHeight(0))
        Next

        For c As Integer = 1 To Me._Cols - 1
            Me._ColWidth.Add(Me._ColWidth(0))
        Next

        ' Any StrFormat alignment set earlier is overwritten by centring here.
        Me._StringFormat.Alignment = StringAlignment.Center
        Me._StringFormat.LineAlignment = StringAlignment.Center
    End Sub
    ''' <summary>
    ''' Grey from weighted channels; red (255,0,0) gives 76.5, which CInt rounds to the even 76.
    ''' Alpha is dropped.
    ''' </summary>
    Private Function ConvertColorToBlackWhite(ByVal CurrentColor As Color) As Color
        Dim pixel As Int32 = CInt(CurrentColor.R * 0.3 + CurrentColor.G * 0.59 + CurrentColor.B * 0.11)
        Return Color.FromArgb(255, pixel, pixel, pixel)
    End Function
    Public Sub Draw(ByVal g As Graphics)
        Dim p As Pen = New Pen(Color.Black, Me._LineWidth)
        Dim r As Integer
        Dim c As Integer
        Dim l As Single
        Dim t As Single
        Dim Width As Single
        Dim ColorFixed, ColorHeadColCombine As Color
        Dim ColumnTitle As TableHeaderColCombine
        Dim i As Integer

        ColorFixed = Me._ColorFixed
        ColorHeadColCombine = Me._ColorHeadColCombine

        ' Fax white wins over grey conversion; with neither option the configured colours are
        ' used.
        If Me._OptimizedForFax Then
            ColorFixed = Color.White
            ColorHeadColCombine = Color.White
        Else
            If Me._ColorBlackWhite Then
                ColorFixed = ConvertColorToBlackWhite(Me._ColorFixed)
                ColorHeadColCombine = ConvertColorToBlackWhite(Me._ColorHeadColCombine)
            End If
        End If

        l = Me._Left
        t = Me._Top

        If Me._HeadColCombineList.Count > 0 Then
            ' Row 0 gives up the band height, once, so the band and the grid together still span
            ' the table height.
            If Not Me._HeadColCombineTaken Then
                Me._RowHeight(0) = CSng(Me._RowHeight(0)) - Me._HeadColCombineHeight
                Me._HeadColCombineTaken = True
            End If
            For i = 0 To Me._HeadColCombineList.Count - 1
                ColumnTitle = DirectCast(Me._HeadColCombineList(i), TableHeaderColCombine)

                l = Me._Left
                ' The band starts after the widths of the columns before StartCol and spans
                ' StartCol to EndCol inclusive: widths of 100, StartCol 1, EndCol 2 give x =
                ' Left+100 and width 200.
                For c = 0 To ColumnTitle.StartCol - 1
                    l += CSng(Me._ColWidth(c))
                Next
                Width = 0
                For c = ColumnTitle.StartCol To ColumnTitle.EndCol
                    Width += CSng(Me._ColWidth(c))
                Next
                Using b As New Drawing.SolidBrush(ColorHeadColCombine)
                    g.FillRectangle(b, l, t, Width, Me._HeadColCombineHeight)
                End Using
                g.DrawRectangle(p, l, t, Width, Me._HeadColCombineHeight)
                Using f As New Font(Me._Font.Name, Me._Font.Size, FontStyle.Bold)
                    g.DrawString(ColumnTitle.Text, f, Brushes.Black, New RectangleF(l, t, Width, Me._HeadColCombineHeight + Me._LineWidth), Me._StringFormat)
                End Using
            Next

            ' Every band sits on the same strip, so the grid starts one band height lower whatever
            ' the band count.
            t += Me._HeadColCombineHeight
        End If

        For r = 0 To Me._Rows - 1
            If r > 0 Then
                ' Each row starts where the previous one ended, so with row 0 shortened by the
                ' band, row 1 starts where it would without any band.
                t += CSng(Me._RowHeight(r - 1))
            End If
            For c = 0 To Me._Cols - 1
                If c = 0 Then
                    l = Me._Left
                Else
                    l += CSng(Me._ColWidth(c - 1))
                End If
                ' Or shades a cell in any fixed row or fixed column; with the defaults, row 0 and
                ' column 0.
                If c < Me._FixedCols Or r < Me._FixedRows Then
                    Using b As New Drawing.SolidBrush(ColorFixed)
                        g.FillRectangle(b, l, t, CSng(Me._ColWidth(c)), CSng(Me._RowHeight(r)))
                    End Using
                End If
                g.DrawRectangle(p, l, t, CSng(Me._ColWidth(c)), CSng(Me._RowHeight(r)))
            Next
        Next
        p.Dispose()

    End Sub
    Public Sub TextMatrix(ByRef g As Graphics, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String)
        TextMatrix(g, Row, Col, Text, FontStyle.Regular)
    End Sub
    ''' <summary>
    ''' Draws text into one cell, found by summing widths before Col and heights before Row plus the
    ''' band; Row and Col must be within the stored lists. Run it after Draw so row 0 already lacks
    ''' the band height, or rows below 0 land one band too low.
    ''' </summary>
    Public Sub TextMatrix(ByRef g As Graphics, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String, ByVal FontStyle As FontStyle)
        Dim r, c As Integer
        Dim l, t As Single
        Dim state As Drawing2D.GraphicsState
        Dim Font As Font
        Font = New Font(Me._Font.Name, Me._Font.Size, FontStyle)

        l = Me._Left
        t = Me._Top

        ' Saving the state lets the translate and rotate below be undone at the end.
        state = g.Save()

        If Me._HeadColCombineList.Count > 0 Then
            t += Me._HeadColCombineHeight
        End If
        For c = 1 To Col
            l += CSng(Me._ColWidth(c - 1))
        Next
        For r = 1 To Row
            t += CSng(Me._RowHeight(r - 1))
        Next

        ' The literal two characters backslash and n, not a newline, become a line break.
        Text = Text.Replace("\n", vbCrLf)

        g.TranslateTransform(l, t)
        Select Case Me._AlignText
            Case Table.eAlignText.BottomToTop
                g.RotateTransform(-90)
                ' After rotating -90 degrees the local x axis points up, so moving -RowHeight
                ' along it puts the origin at the cell's bottom-left; the rectangle's width is the
                ' row height, the direction the text runs.
                g.TranslateTransform(-CSng(Me._RowHeight(Row)), 0)
                g.DrawString(Text, Font, Brushes.Black, New RectangleF(0, 0, CSng(Me._RowHeight(Row)), CSng(Me._ColWidth(Col))), Me._StringFormat)
            Case Table.eAlignText.TopToBottom
                g.RotateTransform(90)
                ' After rotating 90 degrees the local y axis points left, so moving -ColWidth
                ' along it puts the origin at the cell's top-right.
                g.TranslateTransform(0, -CSng(Me._ColWidth(Col)))
                g.DrawString(Text, Font, Brushes.Black, New RectangleF(0, 0, CSng(Me._RowHeight(Row)), CSng(Me._ColWidth(Col))), Me._StringFormat)
            Case Table.eAlignText.LeftToRight
                g.DrawString(Text, Font, Brushes.Black, New RectangleF(0, 0, CSng(Me._ColWidth(Col)), CSng(Me._RowHeight(Row))), Me._StringFormat)
        End Select
        g.Restore(state)

        Font.Dispose()

    End Sub
    ''' <summary>
    ''' Draws multi-line text into a cell through FString, one call per line, positioned from the
    ''' cell's horizontal centre; AlignText is not applied.
    ''' </summary>
    Public Sub fTextMatrix(ByRef g As Graphics, ByVal Row As Integer, ByVal Col As Integer, ByVal Text As String, Optional ByVal FontStyle As FontStyle = FontStyle.Regular)
        Dim r, c As Integer
        Dim l, t As Single
        Dim fstr As FString
        Dim size As SizeF
        Dim split() As String
        Dim tmp_font As Font

        tmp_font = New Font(Me._Font.Name, Me._Font.Size, FontStyle)

        l = Me._Left
        t = Me._Top
        ' Measured with the base font, not the styled one, and on the whole text before it is
        ' split.
        size = g.MeasureString(Text, Me._Font)

        If Me._HeadColCombineList.Count > 0 Then
            t += Me._HeadColCombineHeight
        End If
        For c = 1 To Col
            l += CSng(Me._ColWidth(c - 1))
        Next
        For r = 1 To Row
            t += CSng(Me._RowHeight(r - 1))
        Next

        fstr = New FString

        Select Case Me._StringFormat.Alignment
            Case StringAlignment.Near
                fstr.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Left
            Case StringAlignment.Center
                fstr.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Center
            Case StringAlignment.Far
                fstr.HorizontalAlignment = System.Windows.Forms.HorizontalAlignment.Right
        End Select

        fstr.VerticalAlignment = StringAlignment.Far

        ' Both the literal backslash-n pair and | end a line.
        Text = Text.Replace("\n", "|")
        split = Text.Split(New Char() {"|"c})

        ' Start offset is half the row height minus the line count times a measured height over
        ' 1.5; row height 60, 2 lines, height 15 gives 30 - 20 = 10.
        t += (CSng(Me._RowHeight(Row)) / 2 - ((split.GetUpperBound(0) + 1) * size.Height / 1.5))

        For r = 0 To split.GetUpperBound(0)
            size = g.MeasureString(split(r), Me._Font)
            ' Line r is placed (r+1) line heights below the start; x is the cell's horizontal
            ' centre.
            fstr.Draw(split(r), g, tmp_font, Brushes.Black, l + CSng(Me._ColWidth(Col)) / 2, t + (r + 1) * size.Height)
        Next

        tmp_font.Dispose()
    End Sub
    ''' <summary>
    ''' Frames a whole row in red, twice the line width thick and inset by two line widths; Left 10,
    ''' Width 300, LineWidth 1 gives x 12 and width 296. Only ColorBlackWhite turns it grey; fax
    ''' mode does not change it.
    ''' </summary>
    Public Sub SelectRow(ByRef g As Graphics, ByVal Row As Integer)
        Dim p As Pen
        Dim tmpColor As Color
        Dim t As Single

        t = Me._Top

        If Me._HeadColCombineList.Count > 0 Then
            t += Me._HeadColCombineHeight
        End If

        For r As Integer = 1 To Row
            t += CSng(Me._RowHeight(r - 1))
        Next

        tmpColor = Color.Red
        If Me._ColorBlackWhite Then
            tmpColor = ConvertColorToBlackWhite(tmpColor)
        End If

        p = New Pen(tmpColor, 2 * Me._LineWidth)
        g.DrawRectangle(p, Me._Left + 2 * Me._LineWidth, t + 2 * Me._LineWidth, Me._Width - 4 * Me._LineWidth, CSng(Me._RowHeight(Row)) - 4 * Me._LineWidth)
        p.Dispose()
    End Sub
    ''' <summary>
    ''' Bands are cleared by Init, so add them afterwards; columns must lie within the stored
    ''' widths, and an EndCol below StartCol gives a zero-width band.
    ''' </summary>
    Public Sub AddHeadColCombine(ByVal startCol As Integer, ByVal endCol As Integer, ByVal text As String)
        Dim ColumnTitle As TableHeaderColCombine
        ColumnTitle = New TableHeaderColCombine(startCol, endCol, text)
        Me._HeadColCombineList.Add(ColumnTitle)
    End Sub
#End Region

End Class
''' <summary>
''' One merged title: the inclusive column range it spans and its text.
''' </summary>
Public Structure TableHeaderColCombine
    Private _StartCol As Integer
    Private _EndCol As Integer
    Private _Text As String

    Public Property StartCol() As Integer
        Get
            Return Me._StartCol
        End Get
        Set(ByVal Value As Integer)
            Me._StartCol = Value
        End Set
    End Property
    Public Property EndCol() As Integer
        Get
            Return Me._EndCol
        End Get
        Set(ByVal Value As Integer)
            Me._EndCol = Value
        End Set
    End Property
    Public Property Text() As String
        Get
            Return Me._Text
        End Get
        Set(ByVal Value As String)
            Me._Text = Value
        End Set
    End Property

    Public Sub New(ByVal startCol As Integer, ByVal endCol As Integer, ByVal text As String)
        Me._StartCol = startCol
        Me._EndCol = endCol
        Me._Text = text
    End Sub
End Structure
