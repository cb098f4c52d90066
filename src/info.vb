''' <summary>
''' About box that fills its title and labels on load from GV's name, version, update date, author
''' and homepage values.
''' </summary>
Public Class info

    Private Sub info_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = GV.SoftName & "について"
        namelbl.Text = GV.SoftName & " " & GV.Version
        datelbl.Text = "最終更新日 : " & GV.LastUpdate
        programmerlbl.Text = "作者 : " & GV.Programmer
        homepagelbl.Text = "ホームページ : " & GV.Homepage
    End Sub

End Class
