''' <summary>
''' Shows the program's title and version; OK closes it.
''' </summary>
Public Class InfoDialog

    Private Sub InfoDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Text = "Info zu " & My.Application.Info.Title
        TitleLabel.Text = My.Application.Info.Title
        VersionLabel.Text = "Version " & My.Application.Info.Version.ToString()
    End Sub

End Class
