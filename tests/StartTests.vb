''' <summary>
''' Starts the main window under two conditions. With default settings, the PVS scan and the
''' appointment download both report being disabled, and their start buttons stay off. When another
''' process's command line already names the program's exe, the window shows a message box, which
''' WithModal closes, and then disposes itself.
''' </summary>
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

    <Fact>
    Public Sub SecondStartIsRefusedAndEnds()
        ResetSettings()
        ' Under Mono a running instance is a process whose command line names the program's exe.
        Dim running = Process.Start("sh", "-c ""sleep 60"" " & Path.GetFileName(Reflection.Assembly.GetEntryAssembly().Location))
        Try
            WithModal(Sub() WithMainWindow(Sub(window) Assert.True(WaitUntil(Function() window.IsDisposed))),
                      Sub(box) box.Close())
        Finally
            running.Kill()
        End Try
    End Sub

End Class
