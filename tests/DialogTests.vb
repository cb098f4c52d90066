''' <summary>
''' Drives the Setting and info dialogs against a fresh INI file. ShowSetting opens a dialog
''' modally, runs a test's checks and edits from its Shown handler, then clicks a button, which
''' closes the dialog and lets ShowDialog return. The OK case reads the INI back through GV.LoadINI;
''' the Cancel case compares the file's text.
''' </summary>
Public Class DialogTests

    Public Sub New()
        ' Without an INI the dialog opens on LoadINI's defaults.
        File.Delete(GV.IniFile)
    End Sub

    ''' <summary>Opens the dialog modally, sets its controls and presses a button once it is shown.</summary>
    Private Shared Function ShowSetting(ByVal change As Action(Of Setting), ByVal button As Func(Of Setting, Button)) As Setting
        Dim dialog As New Setting()
        ' Shown fires after Load has filled the controls, so the handler sees the loaded state.
        AddHandler dialog.Shown, Sub()
                                     change(dialog)
                                     button(dialog).PerformClick()
                                 End Sub
        dialog.ShowDialog()
        Return dialog
    End Function

    <Fact>
    Public Sub SettingOpensWithDefaultsAndOkSavesToIni()
        Dim dialog As Setting = ShowSetting(Sub(d)
                                                ' The defaults with no INI: WavPack, the original
                                                ' folder, high compression and Exe checked.
                                                Assert.True(d.wavpackrb.Checked And d.orgrb.Checked And d.highrb.Checked And d.exechk.Checked)
                                                d.flacrb.Checked = True
                                                d.folderrb.Checked = True
                                                d.foldertb.Text = "/tmp/出力"
                                                d.lowrb.Checked = True
                                                d.exechk.Checked = False
                                            End Sub, Function(d) d.okbtn)
        Assert.Equal(DialogResult.OK, dialog.DialogResult)
        GV.LoadINI()
        ' The folder is read back with a backslash added after the text that was typed.
        Assert.Equal({"FLAC", "folder", "/tmp/出力\", "低", "False"}, {GV.IniMode, GV.IniSaveMode, GV.IniFolder, GV.IniWvCmp, GV.IniWvExe})
    End Sub

    <Fact>
    Public Sub SettingKeepsAnotherCompressionAndCancelWritesNothing()
        Dim ini As String = "[WavPack]" & vbCrLf & "Cmp=標準" & vbCrLf
        File.WriteAllText(GV.IniFile, ini)
        ShowSetting(Sub(d)
                        Assert.True(d.normalrb.Checked)
                        d.flacrb.Checked = True
                    End Sub, Function(d) d.cancelbtn)
        ' Cancel must leave the file as it was, and "標準" must select the normal button.
        Assert.Equal(ini, File.ReadAllText(GV.IniFile))
    End Sub

    <Fact>
    Public Sub InfoShowsNameAndVersion()
        Using dialog As New info()
            dialog.Show()
            Assert.Contains(GV.SoftName & " " & GV.Version, dialog.namelbl.Text)
        End Using
    End Sub

End Class
