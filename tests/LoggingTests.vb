''' <summary>
''' The daily log files of the upload pane and the default log folder.
''' </summary>
Public Class LoggingTests

    Public Sub New()
        ResetSettings()
    End Sub

    <Fact>
    Public Sub UploadPaneLinesGoToTheDailyLogAndOldLogFilesAreRemoved()
        Dim logs = NewTempDirectory()
        Dim old = Path.Combine(logs, "gdt-agent-2020-01-01.txt")
        Dim recent = Path.Combine(logs, "gdt-agent-recent.txt")
        Dim otherFile = Path.Combine(logs, "befund.pdf")
        Dim otherFolder = Path.Combine(logs, "befunde")
        File.WriteAllText(old, "")
        File.WriteAllText(recent, "")
        File.WriteAllText(otherFile, "")
        Directory.CreateDirectory(otherFolder)
        File.WriteAllText(Path.Combine(otherFolder, "alt.pdf"), "")
        ' Mono takes a file's creation time from the older of its change and modification times.
        File.SetLastWriteTime(old, Now.AddDays(-31))
        File.SetLastWriteTime(recent, Now.AddDays(-29))
        File.SetLastWriteTime(otherFile, Now.AddDays(-31))
        Directory.SetLastWriteTime(otherFolder, Now.AddDays(-31))
        Settings.GdtLogDirectory = logs
        Settings.GdtLoggingEnabled = True
        WithMainWindow(Sub(window)
                           ' The lines can be read while the program runs.
                           Dim todaysLog = File.ReadAllText(Path.Combine(logs, "gdt-agent-" & Today.ToString("yyyy-MM-dd") & ".txt"))
                           Assert.Matches("^\[\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\] PVS-Auswertung deaktiviert, wird nicht gestartet.", todaysLog)
                       End Sub)

        Assert.False(File.Exists(old))
        Assert.True(File.Exists(recent))
        ' Only the program's own log files are removed.
        Assert.True(File.Exists(otherFile) AndAlso File.Exists(Path.Combine(otherFolder, "alt.pdf")))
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
