''' <summary>
''' Dialog that shows the stored settings in its controls when it loads and writes each of them back
''' when OK is clicked. Load compares every setting against one exact string, so an unrecognised
''' value falls to the Not branch: WavPack, the original folder, normal compression, Exe unchecked.
''' </summary>
Public Class Setting

    Private Sub Setting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '現在の設定を読込（未設定の項目は既定値）
        GV.LoadINI()
        flacrb.Checked = (GV.IniMode = "FLAC")
        wavpackrb.Checked = Not flacrb.Checked
        folderrb.Checked = (GV.IniSaveMode = "folder")
        orgrb.Checked = Not folderrb.Checked
        foldertb.Text = GV.IniFolder
        highrb.Checked = (GV.IniWvCmp = "高")
        lowrb.Checked = (GV.IniWvCmp = "低")
        normalrb.Checked = Not (highrb.Checked Or lowrb.Checked)
        exechk.Checked = (GV.IniWvExe = "True")
    End Sub

    Private Sub okbtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okbtn.Click
        '設定ファイルに書込
        CF.WriteINI(If(flacrb.Checked, "FLAC", "WavPack"), "Encode", "Mode")
        CF.WriteINI(If(folderrb.Checked, "folder", "org"), "Save", "Mode")
        CF.WriteINI(foldertb.Text, "Save", "Folder")
        If highrb.Checked Then
            CF.WriteINI("高", "WavPack", "Cmp")
        ElseIf lowrb.Checked Then
            CF.WriteINI("低", "WavPack", "Cmp")
        Else
            CF.WriteINI("標準", "WavPack", "Cmp")
        End If
        ' CStr of a Boolean gives "True" or "False", the exact text that Load compares IniWvExe
        ' with.
        CF.WriteINI(CStr(exechk.Checked), "WavPack", "Exe")
    End Sub

End Class
