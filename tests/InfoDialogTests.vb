''' <summary>
''' Opens the info dialog through its menu item, whose click blocks until the modal closes, so
''' WithModal hands the dialog over. The title and version labels must match the application's
''' assembly info, and after OK no InfoDialog may stay open.
''' </summary>
Public Class InfoDialogTests

    <Fact>
    Public Sub HilfeInfoShowsTitleAndVersion()
        ResetSettings()
        Dim info = Global.CaltaRio.My.MyProject.Application.Info
        WithMainWindow(Sub(window)
                           WithModal(Sub() window.InfoZuLorbevikGDTAgemtToolStripMenuItem.PerformClick(),
                                     Sub(dialog)
                                         Dim infoDialog = Assert.IsType(Of InfoDialog)(dialog)
                                         Assert.Equal(info.Title, infoDialog.TitleLabel.Text)
                                         Assert.Equal("Version " & info.Version.ToString(), infoDialog.VersionLabel.Text)
                                         infoDialog.OKButton.PerformClick()
                                     End Sub)
                           Assert.Empty(Application.OpenForms.OfType(Of InfoDialog)())
                       End Sub)
    End Sub

End Class
