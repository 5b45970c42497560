''' <summary>
''' Builds RecentFile_List over a small File menu and checks the slot texts after adds, a click, a
''' save and a fresh read-back. Settings come from a new file each time, so every list starts empty.
''' </summary>
Public Class RecentFileListTests
    ''' <summary>
    ''' Joins the texts of slots 1 to Count with "|" and shows a hidden slot as "-".
    ''' </summary>
    Private Shared Function Texts(ByVal List As RecentFile_List, ByVal Count As Byte) As String
        Dim s As New List(Of String)
        For i As Byte = 1 To Count
            s.Add(If(List.MnuItem(i).Available, List.MnuItem(i).Text, "-"))
        Next
        Return String.Join("|", s)
    End Function

    <Fact>
    Public Sub AddClickSaveAndReadBack()
        Setting.Load(SettingTests.NewFile("app.cfg"), "Tester")
        Dim fileMenu As New ToolStripMenuItem("File")
        Dim marker As New ToolStripMenuItem("Save")
        fileMenu.DropDownItems.AddRange(New ToolStripItem() {New ToolStripMenuItem("Open"), marker, New ToolStripMenuItem("Exit")})
        Dim list As New RecentFile_List(fileMenu, marker, 3)
        ' The first slot is expected at index 3 of the menu, after the marker at index 1.
        Assert.Same(list.MnuItem(1), fileMenu.DropDownItems(3))
        Assert.Equal("-|-|-", Texts(list, 3))

        list.Add("a.txt") : list.Add("b.txt") : list.Add("c.txt")
        ' A.TXT counts as a duplicate of a.txt regardless of case. It moves to the top with the
        ' new spelling, and the list stays at three.
        list.Add("A.TXT")
        Assert.Equal("&1 A.TXT|&2 c.txt|&3 b.txt", Texts(list, 3))
        ' A fourth distinct name pushes out the oldest entry, b.txt.
        list.Add("d.txt")
        Assert.Equal("&1 d.txt|&2 A.TXT|&3 c.txt", Texts(list, 3))

        Dim clicked As String = Nothing
        AddHandler list.Click, Sub(name) clicked = name
        list.MnuItem(2).PerformClick()
        Assert.Equal("A.TXT", clicked)

        list.Save()
        ' Save writes to Setting, so a list built over another menu reads back the same entries in
        ' the same order.
        Dim again As New RecentFile_List(New ToolStripMenuItem("File"), 0, 3)
        Assert.Equal("&1 d.txt|&2 A.TXT|&3 c.txt", Texts(again, 3))
    End Sub

    <Fact>
    Public Sub LongNamesAreShortened_AndMaxCountIsCappedAtNine()
        Setting.Load(SettingTests.NewFile("app.cfg"), "Tester")
        Dim list As New RecentFile_List(New ToolStripMenuItem("File"), 0, 12)
        ' A requested maximum of 12 is capped at 9.
        Assert.Equal(9, list.MaxCount)
        list.Add("C:\Users\Someone\Documents\Projects\2026\December\report.txt")
        Assert.Equal("&1 C:\...\Documents\Projects\2026\December\report.txt", list.MnuItem(1).Text)
        list.Add("C:\" & New String("x"c, 60) & ".txt")
        ' The folders after the drive become "...", and a name still too long is cut to 40
        ' characters followed by "...".
        Assert.Equal("&1 C:\...\" & New String("x"c, 40) & "...", list.MnuItem(1).Text)
    End Sub
End Class
