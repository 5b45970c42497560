Imports System.Drawing.Printing

''' <summary>
''' These run without a usable printer, so they check the fallback values and the transforms.
''' </summary>
Public Class PrintTests
    <Fact>
    Public Sub SetMarginBoundsReportsThatNoPrinterCanBeMeasuredHere()
        Dim printer As New Print_PHYSICAL
        printer.SetMarginBounds(New PrintDocument)
        ' With no printer to measure, the flag and a message are set, MarginBounds stays empty and
        ' Margins keep 25, 10, 10, 20.
        Assert.True(printer.InvalidPrinterException)
        Assert.NotEmpty(printer.ExceptionMessage)
        Assert.Equal(Rectangle.Empty, printer.MarginBounds)
        Assert.Equal(New Margins(25, 10, 10, 20), printer.Margins)
    End Sub

    <Fact>
    Public Sub Drive270TurnsThePageBy270Degrees()
        Using bmp As New Bitmap(10, 10), g As Graphics = Graphics.FromImage(bmp)
            Dim printer As New Print_PHYSICAL
            printer.Drive270(g)
            Dim m() As Single = g.Transform.Elements
            ' The Elements are m11, m12, m21, m22, dx, dy. The values 0, -1, 1, 0 are a 270-degree
            ' rotation, and dy 10, the bitmap's height, keeps the turned page in view.
            Assert.Equal({0, -1, 1, 0, 0, 10}, m.Select(Function(v) CInt(Math.Round(v))))
        End Using
    End Sub

    <Fact>
    Public Sub PageFrameHeadingsComeFromResourcesUntilOneIsSet()
        Dim frame As New PageFrame
        Assert.Equal({"Development", "Project No.", "Page", "Pos.", "Date"},
                     {frame.Project_Heading, frame.ProNr_Heading, frame.Side_Heading, frame.Pos_Heading, frame.Date_Heading})
        Assert.Equal("", frame.AddInfo)
        frame.Pos_Heading = "Item"
        ' Setting one heading is expected to leave the other four Nothing instead of their
        ' resource defaults.
        Assert.Equal({Nothing, Nothing, Nothing, "Item", Nothing},
                     {frame.Project_Heading, frame.ProNr_Heading, frame.Side_Heading, frame.Pos_Heading, frame.Date_Heading})
    End Sub
End Class
