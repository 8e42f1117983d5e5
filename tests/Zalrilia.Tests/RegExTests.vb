''' <summary>
''' Checks the RegEx path helpers: an extension comes back without its dot, or empty when there is
''' none, and a directory keeps its trailing backslash.
''' </summary>
Public Class RegExTests

    <Fact>
    Public Sub ExtensionIsEmptyWithoutDot()
        Assert.Equal("", RegEx.GetFilenameExtension("README"))
        Assert.Equal("", RegEx.GetFilenameExtension("C:\dir\file"))
        Assert.Equal("txt", RegEx.GetFilenameExtension("C:\dir\file.txt"))
    End Sub

    <Fact>
    Public Sub DirectoryDropsOnlyTrailingBaseName()
        Assert.Equal("C:\log\", RegEx.GetDirectory("C:\log\log"))
        ' A path that already ends in a backslash comes back unchanged.
        Assert.Equal("C:\dir\", RegEx.GetDirectory("C:\dir\"))
    End Sub

End Class
