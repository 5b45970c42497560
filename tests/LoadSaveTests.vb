''' <summary>
''' Drives LoadSave with a fake document that records each LoadFile and SaveFile call together with
''' the FileName LoadSave holds at that moment. This shows the order of calls, the recent-file
''' entries in the menu, and what a failed load leaves behind. Each LoadSave starts from settings in
''' a new file, so its recent list starts empty.
''' </summary>
Public Class LoadSaveTests
    Private Class Document
        Implements ILoadSave
        Public LoadSave As LoadSave
        Public Calls As New List(Of String)
        ''' <summary>
        ''' When set, LoadFile throws it before recording anything, which stands in for a file that
        ''' cannot be read.
        ''' </summary>
        Public LoadError As Exception

        Public Function DataChanged() As Boolean Implements ILoadSave.DataChanged
            Return False
        End Function
        Public Sub LoadFile() Implements ILoadSave.LoadFile
            If LoadError IsNot Nothing Then Throw LoadError
            Calls.Add("load " & LoadSave.FileName)
        End Sub
        Public Sub SaveFile() Implements ILoadSave.SaveFile
            Calls.Add("save " & LoadSave.FileName)
        End Sub
    End Class

    Private Shared Function NewLoadSave(ByVal Doc As Document, ByVal FileMenu As ToolStripMenuItem) As LoadSave
        ' A new random settings path on each call keeps recent entries from leaking between tests.
        Setting.Load(SettingTests.NewFile("app.cfg"), "Tester")
        ' Plays the part of the preview item in MainForm: the recent entries go below it.
        Dim marker As New ToolStripMenuItem("Save")
        FileMenu.DropDownItems.Add(marker)
        Doc.LoadSave = New LoadSave(Doc, FileMenu, marker)
        Return Doc.LoadSave
    End Function

    <Fact>
    Public Sub LoadSaveAndRecentClick()
        Dim doc As New Document
        Dim fileMenu As New ToolStripMenuItem("File")
        Dim ls As LoadSave = NewLoadSave(doc, fileMenu)

        Assert.True(ls.Load("one.txt"))
        Assert.True(ls.Load("two.txt"))
        ls.FileName = "three.txt"
        Assert.True(ls.Save())
        Assert.Equal({"load one.txt", "load two.txt", "save three.txt"}, doc.Calls)

        ' After two loads and one save, one.txt is third, so a save also adds its name to the
        ' list.
        Dim item As ToolStripItem = fileMenu.DropDownItems.Cast(Of ToolStripItem).First(Function(i) i.Text = "&3 one.txt")
        item.PerformClick()
        Assert.Equal("load one.txt", doc.Calls.Last)
        Assert.Equal("one.txt", ls.FileName)
        ' Clicking an entry loads it again and moves it to the first slot.
        Assert.Equal("&1 one.txt", fileMenu.DropDownItems(2).Text)
    End Sub

    <Fact>
    Public Sub FailedLoadKeepsTheOldNameAndNoRecentEntry()
        Dim doc As New Document With {.LoadError = New IO.IOException("locked")}
        Dim fileMenu As New ToolStripMenuItem("File")
        Dim ls As LoadSave = NewLoadSave(doc, fileMenu)
        ls.FileName = "good.txt"

        ' The exception reaches the caller, FileName keeps its old value, and the first recent
        ' slot stays hidden.
        Assert.Throws(Of IO.IOException)(Function() ls.Load("bad.txt"))
        Assert.Equal("good.txt", ls.FileName)
        Assert.False(fileMenu.DropDownItems(2).Available)
        Assert.Equal("All Files (*.*)|*.*", ls.Filter)
    End Sub
End Class
