Public Class StartTests

    <Fact>
    Public Sub MainWindowWithDefaultSettingsReportsBothSidesDisabled()
        ResetSettings()
        WithMainWindow(Sub(window)
            Assert.Contains("PVS-Auswertung deaktiviert, wird nicht gestartet.", window.DirectoryOutput.Text)
            Assert.Contains("Termin-Download deaktiviert, wird nicht gestartet.", window.WebServiceOutput.Text)
            Assert.False(window.UploadStartButton.Enabled)
            Assert.False(window.DownloadStartButton.Enabled)
        End Sub)
    End Sub

End Class
