''' <summary>The rules that the conversions rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub SearchStrFileTakesTheFileMatchingMostWords()
        Dim folder As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        For Each name As String In {"Artist - Other.wv", "sub/Artist - Album.wv", "Artist - Album.flac"}
            File.WriteAllText(Path.Combine(folder, name), "")
        Next
        ' The .flac is skipped for its extension; with False the subfolder file matching both
        ' words wins, while with True only the top-level file is taken.
        Assert.Equal(Path.Combine(folder, "sub/Artist - Album.wv"), CF.SearchStrFile(folder, False, "Artist Album", ".wv"))
        Assert.Equal(Path.Combine(folder, "Artist - Other.wv"), CF.SearchStrFile(folder, True, "Artist Album", ".wv"))
        ' No file containing the words gives the empty string.
        Assert.Equal("", CF.SearchStrFile(folder, False, "Nobody Album", ".wv"))
    End Sub

    <Theory>
    <InlineData("utf-16", "Log", 1200)>
    <InlineData("us-ascii", "Log", 20127)>
    <InlineData("shift_jis", "リッピングログ", 932)>
    <InlineData("utf-8", "リッピングログ", 65001)>
    Public Sub GetCodeDetectsTheEncoding(ByVal name As String, ByVal text As String, ByVal codePage As Integer)
        ' GetBytes writes no byte-order mark, so GetCode has to tell the encoding from the text's
        ' bytes alone.
        Assert.Equal(codePage, CF.GetCode(Encoding.GetEncoding(name).GetBytes(text)).CodePage)
    End Sub

End Class
