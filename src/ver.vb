''' <summary>
''' Shows the assembly's title in Label1 and "Version " plus its version in Label2 when the form
''' loads.
''' </summary>
Public Class ver

    Private Sub ver_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        'アセンブリのタイトルとバージョンを表示
        Label1.Text = My.Application.Info.Title
        Label2.Text = "Version " & My.Application.Info.Version.ToString()
    End Sub

End Class
