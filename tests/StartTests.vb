''' <summary>
''' Runs the start stub with bad command lines and expects exit code 255 and a matching log line:
''' one file of an unsupported extension, or exactly two arguments.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub OneFileOfAnotherExtensionIsRefused()
        Dim folder As String = NewFolder()
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "memo")
        Assert.Equal(255, RunStart(folder, Path.Combine(folder, "notes.txt")))
        Assert.Contains("入力ファイルが不正です", ProgramLog())
    End Sub

    <Fact>
    Public Sub TwoArgumentsAreRefused()
        Assert.Equal(255, RunStart(NewFolder(), "a.wav", "b.wv"))
        Assert.Contains("コマンドラインオプションの数が一致しません", ProgramLog())
    End Sub

End Class
