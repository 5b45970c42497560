''' <summary>
''' Draws text with FString onto a white bitmap, then finds where the ink landed with Ink's bounding
''' box. From that box the tests check placement, measured width, tag styles and alignment. Ranges
''' rather than exact values allow for glyph side bearings and antialiasing.
''' </summary>
Public Class FStringTests
    ''' <summary>
    ''' The smallest rectangle holding every pixel that is not white.
    ''' </summary>
    Public Shared Function Ink(ByVal bmp As Bitmap) As Rectangle
        ' The left and top bounds start past the far edges and the right and bottom bounds at -1,
        ' so the first ink pixel sets all four. On an all-white bitmap the result is
        ' FromLTRB(width, height, 0, 0).
        Dim l As Integer = bmp.Width, t As Integer = bmp.Height, r As Integer = -1, b As Integer = -1
        For y As Integer = 0 To bmp.Height - 1
            For x As Integer = 0 To bmp.Width - 1
                If bmp.GetPixel(x, y).ToArgb <> Color.White.ToArgb Then
                    l = Math.Min(l, x) : r = Math.Max(r, x) : t = Math.Min(t, y) : b = Math.Max(b, y)
                End If
            Next
        Next
        ' The +1 makes Right and Bottom exclusive. For example, ink in columns 10 to 12 gives Left
        ' 10 and Right 13.
        Return Rectangle.FromLTRB(l, t, r + 1, b + 1)
    End Function

    Private Shared Function Draw(ByVal fs As FString, ByVal Text As String, ByVal x As Single, ByVal y As Single) As Rectangle
        ' Each call uses a fresh 400 by 100 bitmap. Only fs keeps state afterwards, in TextWidth.
        Using bmp As New Bitmap(400, 100), g As Graphics = Graphics.FromImage(bmp), f As New Font("DejaVu Sans", 16)
            g.Clear(Color.White)
            fs.Draw(Text, g, f, Brushes.Black, x, y)
            Return Ink(bmp)
        End Using
    End Function

    <Fact>
    Public Sub DrawsMarkedUpLineAndMeasuresIt()
        Dim fs As New FString
        Dim ink As Rectangle = Draw(fs, "ab</BOLD/cd/>ef", 10, 20)
        Assert.InRange(ink.Left, 10, 14)
        Assert.InRange(ink.Top, 20, 30)
        ' The ink must end between 4 pixels short of and 1 pixel past x + TextWidth.
        Assert.InRange(ink.Right, CInt(10 + fs.TextWidth) - 4, CInt(10 + fs.TextWidth) + 1)
        Assert.Equal(HorizontalAlignment.Left, fs.HorizontalAlignment)
        Assert.Equal(StringAlignment.Near, fs.VerticalAlignment)
    End Sub

    <Fact>
    Public Sub TagsAddTheirStyle_UnknownTagsArePlain()
        Dim fs As New FString
        Dim plain As Rectangle = Draw(fs, "Www", 10, 20)
        Dim plainWidth As Single = fs.TextWidth
        ' The lower-case tag still bolds the text, since FString upper-cases the tag name.
        Draw(fs, "</bold/Www/>", 10, 20)
        Assert.True(fs.TextWidth > plainWidth)
        Draw(fs, "</XYZ/Www/>", 10, 20)
        ' An unknown tag must give exactly the plain width.
        Assert.Equal(plainWidth, fs.TextWidth)
        Assert.True(Draw(fs, "</UNL/Www/>", 10, 20).Bottom > plain.Bottom)
        ' Underline extends the ink downwards, but italic leaves the bottom edge where it was.
        Assert.Equal(plain.Bottom, Draw(fs, "</ITA/Www/>", 10, 20).Bottom)
        Assert.True(Draw(fs, "</STO/acs/>", 10, 20).Width > Draw(fs, "acs", 10, 20).Width)
    End Sub

    <Fact>
    Public Sub AlignmentsPlaceTheLineAroundThePoint()
        Dim fs As New FString With {.HorizontalAlignment = HorizontalAlignment.Right, .VerticalAlignment = StringAlignment.Far}
        Dim ink As Rectangle = Draw(fs, "Right", 300, 80)
        ' Right and Far put the ink's right edge near x 300 and its bottom at or above y 80.
        Assert.InRange(ink.Right, 296, 301)
        Assert.InRange(ink.Bottom, 65, 80)
        fs.HorizontalAlignment = HorizontalAlignment.Center
        fs.VerticalAlignment = StringAlignment.Center
        ink = Draw(fs, "Centre", 200, 50)
        ' A sum of Left and Right near 400 means the ink is centred on x 200.
        Assert.InRange(ink.Left + ink.Right, 396, 404)
        Assert.InRange(ink.Top, 36, 50)
        Assert.InRange(ink.Bottom, 50, 64)
    End Sub
End Class
