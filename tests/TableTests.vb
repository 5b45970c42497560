''' <summary>
''' Paints a Table onto a white bitmap and probes pixel colours and dark-pixel counts. The tests
''' check even splits on Init, shading of the first row and column, black grid lines, a merged
''' heading band, text direction and colour modes. Each test builds its own Table.
''' </summary>
Public Class TableTests
    ''' <summary>
    ''' The shading colour expected for the first row and column when ColorFixed is not set.
    ''' </summary>
    Private Shared ReadOnly Gray As Integer = Color.LightGray.ToArgb

    Private Shared Function Paint(ByVal t As Table, ByVal Action As Action(Of Graphics)) As Bitmap
        Dim bmp As New Bitmap(320, 220)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.Clear(Color.White)
            Action(g)
        End Using
        Return bmp
    End Function

    ''' <summary>
    ''' Counts pixels darker than brightness 0.5 inside Area, through the function's implicit return
    ''' variable. It detects where text was drawn.
    ''' </summary>
    Private Shared Function Dark(ByVal bmp As Bitmap, ByVal Area As Rectangle) As Integer
        For y As Integer = Area.Top To Area.Bottom - 1
            For x As Integer = Area.Left To Area.Right - 1
                If bmp.GetPixel(x, y).GetBrightness < 0.5 Then Dark += 1
            Next
        Next
    End Function

    <Fact>
    Public Sub InitSplitsEvenly_DrawShadesFixedRowsAndColumns()
        Dim t As New Table
        ' Init(10, 10, 300, 200, 3, 4) gives columns of 300 / 3 = 100 and rows of 200 / 4 = 50.
        ' Row 4 does not exist and reads as 0.
        t.Init(10, 10, 300, 200, 3, 4)
        Assert.Equal({100.0F, 100.0F, 100.0F}, {t.ColWidth(0), t.ColWidth(1), t.ColWidth(2)})
        Assert.Equal({50.0F, 50.0F, 50.0F, 50.0F}, {t(0), t(1), t(2), t(3)})
        Assert.Equal(0.0F, t(4))
        Dim bmp As Bitmap = Paint(t, AddressOf t.Draw)
        ' (60, 35) lies in both the first row (y 10 to 60) and the first column (x 10 to 110). The
        ' next two points lie only in the first row or only in the first column.
        Assert.Equal(Gray, bmp.GetPixel(60, 35).ToArgb)
        Assert.Equal(Gray, bmp.GetPixel(260, 35).ToArgb)
        Assert.Equal(Gray, bmp.GetPixel(60, 185).ToArgb)
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(160, 85).ToArgb)
        ' x 110 is the line between columns 0 and 1, at 10 + 100.
        Assert.Equal(Color.Black.ToArgb, bmp.GetPixel(110, 85).ToArgb)
    End Sub

    <Fact>
    Public Sub MergedHeaderTitlePushesTheRowsDown()
        Dim t As New Table With {.HeadColCombineHeight = 20, .ColorHeadColCombine = Color.Yellow}
        t.Init(0, 0, 300, 200, 3, 4)
        ' Columns 1 and 2 share a yellow band 20 high, with the title, above the first row.
        t.AddHeadColCombine(1, 2, "Title")
        Dim bmp As Bitmap = Paint(t, Sub(g)
                                         t.Draw(g)
                                         t.TextMatrix(g, 0, 0, "X")
                                     End Sub)
        Assert.Equal(Color.Yellow.ToArgb, bmp.GetPixel(110, 5).ToArgb)
        Assert.True(Dark(bmp, New Rectangle(102, 2, 196, 16)) > 0)
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(50, 10).ToArgb)
        Assert.Equal(Gray, bmp.GetPixel(150, 25).ToArgb)
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(150, 55).ToArgb)
        ' Row 0 is expected to shrink from 50 to 30 to make room for the band. The second Paint
        ' shows that drawing again does not shrink it further.
        Assert.Equal(30.0F, t(0))
        Assert.Equal(0, Dark(bmp, New Rectangle(2, 2, 96, 16)))
        ' Text for cell (0, 0) is expected below the band (y 22 to 48), not inside it.
        Assert.True(Dark(bmp, New Rectangle(2, 22, 96, 26)) > 0)
        Paint(t, AddressOf t.Draw)
        Assert.Equal(30.0F, t(0))
    End Sub

    <Fact>
    Public Sub RowsAndColsSetAfterInit()
        Dim t As New Table
        t.Init(0, 0, 300, 200, 5, 4)
        ' After Init with 5 columns of 60, setting Cols to 3 keeps widths of 60, and a column past
        ' the end reads 0.
        t.Cols = 3
        Assert.Equal({60.0F, 60.0F, 60.0F}, {t.ColWidth(0), t.ColWidth(1), t.ColWidth(2)})
        Assert.Equal(0.0F, t.ColWidth(3))
        t.Cols = 4
        t.ColWidth(3) = 20
        ' Three columns of 60 plus the new column of 20 give a total width of 200.
        Assert.Equal(200.0F, t.Width)
        t.Rows = 2
        ' After Rows is set to 2, row 1 is expected to read 0 until it is set. Then 40 + 80 gives
        ' a Height of 120.
        Assert.Equal(0.0F, t(1))
        t(1) = 80
        t(0) = 40
        Assert.Equal(120.0F, t.Height)
        Dim bmp As Bitmap = Paint(t, AddressOf t.Draw)
        ' x 200 is the right edge of the 200-wide table, so a black line is expected there.
        Assert.Equal(Color.Black.ToArgb, bmp.GetPixel(200, 60).ToArgb)
    End Sub

    <Theory>
    <InlineData(Table.eAlignText.LeftToRight)>
    <InlineData(Table.eAlignText.TopToBottom)>
    <InlineData(Table.eAlignText.BottomToTop)>
    Public Sub TextMatrixWritesInTheCellInItsDirection(ByVal Direction As Table.eAlignText)
        Dim t As New Table With {.AlignText = Direction, .Font = New Font("DejaVu Sans", 12)}
        t.Init(0, 0, 300, 200, 3, 2)
        ' Cell (1, 1) then spans x 100 to 220 and, with rows of 200 / 2, y 100 to 200. All ink
        ' must stay inside it.
        t.ColWidth(1) = 120
        Dim bmp As Bitmap = Paint(t, Sub(g) t.TextMatrix(g, 1, 1, "W.....", FontStyle.Bold))
        Dim ink As Rectangle = FStringTests.Ink(bmp)
        Assert.True(New Rectangle(100, 100, 120, 100).Contains(ink))
        ' The wide bold W is written first, so the first quarter of the cell should hold more ink
        ' than where the dots run: to the right, below, or above when the text runs bottom to top.
        Dim first As Integer = Dark(bmp, New Rectangle(100, 100, 60, 50))
        Select Case Direction
            Case Table.eAlignText.LeftToRight
                Assert.True(ink.Width > ink.Height)
                Assert.True(first > Dark(bmp, New Rectangle(160, 100, 60, 100)))
            Case Table.eAlignText.TopToBottom
                Assert.True(ink.Height > ink.Width)
                Assert.True(first > Dark(bmp, New Rectangle(100, 150, 120, 50)))
            Case Table.eAlignText.BottomToTop
                Assert.True(ink.Height > ink.Width)
                Assert.True(first < Dark(bmp, New Rectangle(100, 150, 120, 50)))
        End Select
    End Sub

    <Fact>
    Public Sub fTextMatrixCentresItsLinesOnTheColumn()
        Dim t As New Table
        t.Init(0, 0, 300, 200, 3, 2)
        ' "|" and "\n" each start a new line, so the ink is expected to be more than two font
        ' heights tall. Left + Right near 300 centres it on column 1, x 100 to 200.
        Dim bmp As Bitmap = Paint(t, Sub(g) t.fTextMatrix(g, 1, 1, "first line|</BOLD/second/>\nthird"))
        Dim ink As Rectangle = FStringTests.Ink(bmp)
        Assert.InRange(ink.Left + ink.Right, 296, 304)
        Assert.True(ink.Height > 2 * t.Font.GetHeight(96))
        Assert.InRange(ink.Top, 100, 150)
    End Sub

    <Fact>
    Public Sub SelectRow_BlackWhiteAndFaxColours()
        Dim t As New Table With {.ColorFixed = Color.Red}
        t.Init(0, 0, 300, 200, 3, 4)
        Dim bmp As Bitmap = Paint(t, Sub(g)
                                         t.Draw(g)
                                         t.SelectRow(g, 2)
                                     End Sub)
        ' ColorFixed replaces the gray in the first row and column, and SelectRow(2) paints row 2
        ' (y 100 to 150) in the same colour. y 97 in row 1 stays white.
        Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(50, 25).ToArgb)
        Assert.Equal(Color.Red.ToArgb, bmp.GetPixel(150, 102).ToArgb)
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(150, 97).ToArgb)

        t.ColorBlackWhite = True
        bmp = Paint(t, Sub(g)
                           t.Draw(g)
                           t.SelectRow(g, 2)
                       End Sub)
        ' In black-and-white mode red becomes gray 76, close to red's luminance weight of 0.299 ×
        ' 255.
        Assert.Equal(Color.FromArgb(76, 76, 76).ToArgb, bmp.GetPixel(50, 25).ToArgb)
        Assert.Equal(Color.FromArgb(76, 76, 76).ToArgb, bmp.GetPixel(150, 102).ToArgb)

        t.OptimizedForFax = True
        bmp = Paint(t, AddressOf t.Draw)
        ' OptimizedForFax leaves the first row and column unshaded.
        Assert.Equal(Color.White.ToArgb, bmp.GetPixel(50, 25).ToArgb)
    End Sub
End Class
