' Setting is one store for the process, so the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class SettingTests
    ''' <summary>
    ''' A file in a new random folder under the temp path, so no two tests share a settings file.
    ''' </summary>
    Public Shared Function NewFile(ByVal Name As String) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), IO.Path.GetRandomFileName(), Name)
    End Function

    <Fact>
    Public Sub ValuesSurviveSaveAndLoad()
        Dim file As String = NewFile("app.cfg")
        Setting.Load(file, "Tester")
        Setting.SetValue("Main\Window", "Width", "640")
        ' The second value replaces the first under the same key.
        Setting.SetValue("Main\Window", "Width", "800")
        Setting.SetValue("Paths", "Dir", "A", "x")
        Setting.SetValue("Paths", "Dir", "B", "y")
        ' The key with sub-keys keeps one value per sub-key, and writing A again replaces x with
        ' z.
        Setting.SetValue("Paths", "Dir", "A", "z")
        Setting.SetValue("Gone\Inner", "Key", "1")
        ' Deleting a section must also remove its nested section, as the check for Gone\Inner
        ' after reloading shows.
        Setting.Delete("Gone")
        Setting.SetValue("Main", "Temp", "1")
        Setting.Delete("Main", "Temp")
        Setting.Save()

        ' Values are read back after a reload, which proves they were written to the file and not
        ' only held in memory.
        Setting.Load(file, "Tester")
        Assert.Equal("800", Setting.GetValue("Main\Window", "Width", "0"))
        ' The typed overload converts the stored "800" to an Integer.
        Assert.Equal(800, Setting.GetValue(Of Integer)("Main\Window", "Width", 0))
        Assert.Equal("z", Setting.GetValue("Paths", "Dir", "A", ""))
        Assert.Equal("y", Setting.GetValue(Of String)("Paths", "Dir", "B", ""))
        Assert.Equal("none", Setting.GetValue("Gone\Inner", "Key", "none"))
        Assert.Equal("none", Setting.GetValue("Main", "Temp", "none"))
    End Sub

    <Fact>
    Public Sub EachUserHasOwnValues_AndMultiValuedKeysAreNotSingleValues()
        Dim file As String = NewFile("app.cfg")
        Setting.Load(file, "Anna Maria")
        Setting.SetValue("S", "One", "1")
        Setting.SetValue("S", "Many", "k", "v")
        ' A key holding sub-keys reads as missing through the single-value overload, and a missing
        ' sub-key also gives the default.
        Assert.Equal("default", Setting.GetValue("S", "Many", "default"))
        Assert.Equal("default", Setting.GetValue("S", "Many", "other", "default"))
        Setting.Save()

        ' Each user name has its own values in the same file, including names with a space or a
        ' leading digit.
        Setting.Load(file, "2Ben")
        Assert.Equal("default", Setting.GetValue("S", "One", "default"))
        Setting.Load(file, "Anna Maria")
        Assert.Equal("1", Setting.GetValue("S", "One", "default"))
    End Sub

    <Fact>
    Public Sub UnreadableFileStartsEmpty()
        Dim file As String = NewFile("broken.cfg")
        Setting.Load(file, "Tester")
        ' After the file is overwritten with non-XML, Load must start from an empty store instead
        ' of throwing, and Save writes a fresh element for the user.
        IO.File.WriteAllText(file, "not xml")
        Setting.Load(file, "Tester")
        Setting.SetValue("S", "K", "v")
        Setting.Save()
        Assert.Contains("<Tester>", IO.File.ReadAllText(file))
    End Sub
End Class
