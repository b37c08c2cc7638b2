''' <summary>
''' バージョン情報。プログラムのタイトルとバージョンを表示する。
''' </summary>
Public Class about

    Private Sub about_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblTitle.Text = My.Application.Info.Title
        ' Both labels come from the assembly attributes; Version.ToString gives all four parts.
        lblVersion.Text = "バージョン " & My.Application.Info.Version.ToString()
    End Sub

End Class
