Public Class RTFTextTests
    <Fact>
    Public Sub OutTextAndfOutTextWriteTextAndTabs()
        Dim rtf As New RTFText With {.RTFBox = New RichTextBox}
        rtf.OutText("Title")
        rtf.OutText("no line end", False)
        rtf.fOutText(" a</BOLD/b/>c\t[2]d\te</xyz/f/>")
        rtf.fOutText("\t[12]x", False)
        Assert.Equal("Title" & vbLf & "no line end a" & "bc" & vbTab & vbTab & "d" & vbTab & "ef" & vbLf & New String(CChar(vbTab), 12) & "x",
                     rtf.RTFBox.Text.Replace(vbCrLf, vbLf))
        rtf.Clear()
        Assert.Equal("", rtf.RTFBox.Text)
    End Sub

    ''' <summary>
    ''' Mono's RichTextBox formats only a selection, not the caret, so a style is seen here on a
    ''' piece written into an empty box.
    ''' </summary>
    <Theory>
    <InlineData("</BOLD/x/>", FontStyle.Bold)>
    <InlineData("</unl/x/>", FontStyle.Underline)>
    <InlineData("</ITA/x/>", FontStyle.Italic)>
    <InlineData("</STO/x/>", FontStyle.Strikeout)>
    <InlineData("</XYZ/x/>", FontStyle.Regular)>
    Public Sub EachTagAddsItsStyle(ByVal Text As String, ByVal Style As FontStyle)
        Dim rtf As New RTFText With {.RTFBox = New RichTextBox}
        rtf.fOutText(Text, False)
        rtf.RTFBox.Select(0, 1)
        Assert.Equal("x", rtf.RTFBox.SelectedText)
        Assert.Equal(Style, rtf.RTFBox.SelectionFont.Style)
    End Sub
End Class
