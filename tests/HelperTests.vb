''' <summary>
''' Checks the shared helpers by their results. ParameterString.Format is expected to return the
''' pattern unchanged whenever its placeholders and arguments do not match one to one. ParseEnum
''' ignores case, Interpolation is checked on two sets of arguments, and DockWinInControl and
''' DockWinOutControl move a form into a panel and back.
''' </summary>
Public Class HelperTests
    <Fact>
    Public Sub ParameterStringFormatsOnlyWhenPlaceholdersFitTheArguments()
        Assert.Equal("a b a 12", ParameterString.Format("{0} {1} {0} {2,2}", "a", "b", 12))
        ' A placeholder carrying a format string such as :N2 makes the pattern come back
        ' unchanged.
        Assert.Equal("{0} {0:N2}", ParameterString.Format("{0} {0:N2}", 1.5))
        Assert.Equal("{1}", ParameterString.Format("{1}", "a"))
        ' An argument that no placeholder uses also leaves the pattern unformatted.
        Assert.Equal("{0}", ParameterString.Format("{0}", "a", "b"))
    End Sub

    <Fact>
    Public Sub ParseEnumAndInterpolation()
        Assert.Equal(DockStyle.Fill, HelpFunction.ParseEnum(Of DockStyle)("fill"))
        Assert.Throws(Of ArgumentException)(Function() HelpFunction.ParseEnum(Of DockStyle)("Nowhere"))
        Assert.Equal(15.0, HelpFunction.Interpolation(0, 10, 10, 20, 5))
        ' With equal first and third arguments the expected result is 0.0, not an error.
        Assert.Equal(0.0, HelpFunction.Interpolation(3, 10, 3, 20, 5))
    End Sub

    <Fact>
    Public Sub DockWinInAndOutOfAControl()
        Dim child As New Form
        Dim host As New Panel
        HelpFunction.DockWinInControl(child, host)
        Assert.Same(host, child.Parent)
        Assert.False(child.TopLevel)
        Assert.Equal(DockStyle.Fill, child.Dock)
        Assert.Equal(FormBorderStyle.None, child.FormBorderStyle)

        HelpFunction.DockWinOutControl(child, host)
        ' Undocking must remove the form from the host's controls and restore a top-level, sizable
        ' window.
        Assert.Empty(host.Controls)
        Assert.True(child.TopLevel)
        Assert.Equal(FormBorderStyle.Sizable, child.FormBorderStyle)
        child.Dispose()
    End Sub
End Class
