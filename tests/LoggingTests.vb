''' <summary>
''' The daily log files of the upload pane and the default log folder.
''' </summary>
Public Class LoggingTests

    Public Sub New()
        ResetSettings()
    End Sub

    <Fact>
    Public Sub UploadPaneLinesGoToTheDailyLogAndOldEntriesAreRemoved()
        Dim logs = NewTempDirectory()
        Dim old = Path.Combine(logs, "gdt-agent-2020-01-01.txt")
        Dim recent = Path.Combine(logs, "gdt-agent-recent.txt")
        File.WriteAllText(old, "")
        File.WriteAllText(recent, "")
        ' Mono takes a file's creation time from the older of its change and modification times.
        File.SetLastWriteTime(old, Now.AddDays(-31))
        File.SetLastWriteTime(recent, Now.AddDays(-29))
        Settings.GdtLogDirectory = logs
        Settings.GdtLoggingEnabled = True
        WithMainWindow(Sub(window)
                       End Sub)

        Dim todaysLog = File.ReadAllText(Path.Combine(logs, "gdt-agent-" & Today.ToString("yyyy-MM-dd") & ".txt"))
        Assert.Matches("^\[\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\] PVS-Auswertung deaktiviert, wird nicht gestartet.", todaysLog)
        Assert.False(File.Exists(old))
        Assert.True(File.Exists(recent))
    End Sub

    <Fact>
    Public Sub TickingLoggingWithoutDirectoryCreatesTheDefaultFolder()
        Dim profile = NewTempDirectory()
        Environment.SetEnvironmentVariable("USERPROFILE", profile)
        WithMainWindow(Sub(window)
                           window.EinstellungenToolStripMenuItem.PerformClick()
                           Dim config = Application.OpenForms.OfType(Of ConfigurationWindow)().Single()
                           ' A message box tells that the folder was made.
                           WithModal(Sub() Raise(config.LoggingEnabledCheckbox, "OnClick", EventArgs.Empty),
                                     Sub(box) box.Close())
                           Assert.True(config.LoggingEnabledCheckbox.Checked)
                           Assert.Equal(profile & "\GDT-Lorbevik-Logs", config.GDTLogDirectoryText.Text)
                           Assert.False(config.GDTLogDirectoryText.Enabled)
                           config.Close()
                       End Sub)
        Assert.True(Directory.Exists(Path.Combine(profile, "GDT-Lorbevik-Logs")))
    End Sub

End Class
