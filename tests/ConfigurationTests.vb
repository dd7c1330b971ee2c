''' <summary>
''' The Konfiguration window as Datei → Einstellungen opens it, and the checks that decide whether a
''' side may start.
''' </summary>
Public Class ConfigurationTests

    ''' <summary>
    ''' This initializer runs inside New before ResetSettings, so the directory path already exists
    ''' as a value when the constructor stores it as the exchange directory.
    ''' </summary>
    Private ReadOnly exchange As String = NewTempDirectory()

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from reset settings with its
    ''' own exchange directory.
    ''' </summary>
    Public Sub New()
        ResetSettings()
        Settings.GdtExchangeDirectory = exchange
    End Sub

    ''' <summary>
    ''' PerformClick returns before the window is closed, so Einstellungen must open it modelessly.
    ''' Single fails the test if the click opened no window, or if a window left over from an
    ''' earlier test is still among OpenForms.
    ''' </summary>
    Private Shared Function OpenConfiguration(window As AgentMainWindow) As ConfigurationWindow
        window.EinstellungenToolStripMenuItem.PerformClick()
        Return Application.OpenForms.OfType(Of ConfigurationWindow)().Single()
    End Function

    <Fact>
    Public Sub SpeichernStoresEveryFieldRestartsTheActiveSideAndSaves()
        Dim archive = NewTempDirectory()
        Settings.Systemname = "SYS"
        Settings.UploadEnabled = True
        WithMainWindow(Sub(window)
                           ' At this point only Systemname is set.
                           ' DownloadNeedsSystemnameLoginnameAndPasswort shows that the download
                           ' side also needs Loginname and Passwort, which are filled in below.
                           Assert.False(window.DownloadStartButton.Enabled)
                           Dim config = OpenConfiguration(window)
                           Assert.Equal(exchange, config.GDTDirectoryText.Text)
                           Assert.Equal("SYS", config.SystemnameBox.Text)
                           config.GDTArchiveDirectoryText.Text = archive
                           config.TlAgentGdtId.Text = "AB"
                           config.PvsAgentId.Text = "CD"
                           config.LoginnameBox.Text = "praxis"
                           config.PasswortBox.Text = "geheim"
                           config.GdtZeichensatzBox.SelectedItem = "ISO-8859-1"
                           config.IgnoreFileCharsetBox.Checked = True
                           config.ExplicitRequestNotRequiredBox.Checked = True
                           config.IsynetServerName.Text = "127.0.0.1"
                           config.IsynetInstanceName.Text = "ISYNET,14330"
                           config.IsynetUsername.Text = "caltario"
                           config.IsynetPassword.Text = "isynet"
                           config.CatchAllPatientennummer.Text = "42"
                           config.SpeichernButton.PerformClick()

                           Assert.True(config.IsDisposed)
                           ' The active upload side was restarted; the download side may start now.
                           Assert.Contains("Auswertung von PVS-Dateien beendet.", window.DirectoryOutput.Text)
                           ' There are two matches: one from the start when the main window opened
                           ' with UploadEnabled, and one from the restart after Speichern.
                           Assert.Equal(2, Text.RegularExpressions.Regex.Matches(window.DirectoryOutput.Text, "DirectoryWatcher gestartet.").Count)
                           Assert.True(window.DownloadStartButton.Enabled)
                       End Sub)

        ' Reload reads back what Save wrote, so the asserts below check stored values and not ones
        ' still held in memory.
        Settings.Reload()
        Assert.Equal({archive, "AB", "CD", "praxis", "geheim", "ISO-8859-1", "127.0.0.1", "ISYNET,14330", "caltario", "isynet"},
                     {Settings.GdtArchiveDirectory, Settings.AgentId, Settings.ZielPvsId, Settings.Loginname, Settings.Password, Settings.GdtCharset,
                      Settings.IsynetServerName, Settings.IsynetInstanceName, Settings.IsynetUsername, Settings.IsynetPassword})
        ' The text "42" arrives as a number, so it is compared with the Integer 42 and not with
        ' the text.
        Assert.Equal(42, Settings.CatchAllPatientennummer)
        Assert.True(Settings.IgnoreFileCharset AndAlso Settings.ExplicitRequestNotRequired)
    End Sub

    <Fact>
    Public Sub IdsAndCharsetKeepTheirDefaultsThroughSaveAndReload()
        ' As on a new installation: the three at their defaults, never assigned.
        Dim fresh As New Global.CaltaRio.My.MySettings()
        ' A SettingsPropertyValue that is created but never assigned holds the property's default.
        ' Save raises SettingsSaving, so MySettings_SettingsSaving assigns each value to itself
        ' before anything is written.
        For Each name In {"AgentId", "ZielPvsId", "GdtCharset"}
            fresh.PropertyValues.Add(New Configuration.SettingsPropertyValue(fresh.Properties(name)))
        Next
        fresh.Save()
        fresh.Reload()
        ' These are the three defaults. A blank among them would mean an unassigned value was
        ' saved empty.
        Assert.Equal({"TLG", "PVS", "Codepage 437"}, {fresh.AgentId, fresh.ZielPvsId, fresh.GdtCharset})
    End Sub

    <Fact>
    Public Sub ChangingOnlyTheGdtIdsIsSavedAndRestartsTheActiveSide()
        ' A stored restart time, so that the picker adds no change of its own.
        Settings.SyncNeustartDateTime = New Date(2026, 12, 1, 8, 0, 0)
        Settings.UploadEnabled = True
        WithMainWindow(Sub(window)
                           Dim config = OpenConfiguration(window)
                           config.TlAgentGdtId.Text = "XY"
                           config.PvsAgentId.Text = "ZW"
                           config.SpeichernButton.PerformClick()
                           ' Two watcher starts show that editing only the two GDT IDs still
                           ' counts as a change and restarts the upload side.
                           Assert.Equal(2, Text.RegularExpressions.Regex.Matches(window.DirectoryOutput.Text, "DirectoryWatcher gestartet.").Count)
                       End Sub)
        Settings.Reload()
        Assert.Equal({"XY", "ZW"}, {Settings.AgentId, Settings.ZielPvsId})
    End Sub

    <Fact>
    Public Sub CatchAllBeyondTheIntegerRangeIsRefusedAndNothingIsStored()
        Settings.Systemname = "SYS"
        WithMainWindow(Sub(window)
                           Dim config = OpenConfiguration(window)
                           config.SystemnameBox.Text = "NEU"
                           ' Digits only, as the key filter lets them through.
                           config.CatchAllPatientennummer.Text = "99999999999"
                           ' 99999999999 is above Int32's maximum of 2147483647, so Speichern
                           ' shows a modal box, which the second action closes. The window stays
                           ' open, and Systemname keeps SYS, so not even the valid "NEU" was
                           ' stored.
                           WithModal(Sub() config.SpeichernButton.PerformClick(), Sub(box) box.Close())
                           Assert.False(config.IsDisposed)
                           ' The window is closed by hand, because Application.OpenForms is shared
                           ' across tests and a leftover window would make a later
                           ' OpenConfiguration's Single fail.
                           config.Close()
                       End Sub)
        Assert.Equal("SYS", Settings.Systemname)
    End Sub

    <Fact>
    Public Sub AbbrechenClosesWithoutStoringTheTextFields()
        Settings.Systemname = "SYS"
        WithMainWindow(Sub(window)
                           Dim config = OpenConfiguration(window)
                           config.SystemnameBox.Text = "NEU"
                           ' Abbrechen disposes the window, and the edited Systemname "NEU" is not
                           ' written back.
                           config.AbbrechenButton.PerformClick()
                           Assert.True(config.IsDisposed)
                       End Sub)
        Assert.Equal("SYS", Settings.Systemname)
    End Sub

    <Theory>
    <InlineData("7"c, False)>
    <InlineData("x"c, True)>
    Public Sub CatchAllTakesDigitsOnly(key As Char, swallowed As Boolean)
        WithMainWindow(Sub(window)
                           Dim config = OpenConfiguration(window)
                           Dim press As New KeyPressEventArgs(key)
                           ' This runs the text box's OnKeyPress with a prepared event, so the
                           ' form's key filter acts as for a typed key. Handled set to True means
                           ' the key is dropped: '7' passes and 'x' is swallowed.
                           Raise(config.CatchAllPatientennummer, "OnKeyPress", press)
                           Assert.Equal(swallowed, press.Handled)
                           config.Close()
                       End Sub)
    End Sub

    <Theory>
    <InlineData(True, "GDT-Austauschverzeichnis ""/nonexistent/gdt"" existiert nicht.")>
    <InlineData(False, "GDT-Archivverzeichnis ""/nonexistent/gdt"" existiert nicht.")>
    Public Sub MissingDirectoryIsReportedAndStartStaysDisabled(exchangeMissing As Boolean, message As String)
        ' Only one directory is broken in each case. The exchange case overrides the temp
        ' directory set in New.
        If exchangeMissing Then Settings.GdtExchangeDirectory = "/nonexistent/gdt" Else Settings.GdtArchiveDirectory = "/nonexistent/gdt"
        Settings.UploadEnabled = True
        WithMainWindow(Sub(window)
                           Assert.Contains(message, window.DirectoryOutput.Text)
                           Assert.False(window.UploadStartButton.Enabled)
                       End Sub)
    End Sub

    <Theory>
    <InlineData("Systemname", "Mandantnummer muss gesetzt sein.")>
    <InlineData("Loginname", "Loginname muss gesetzt sein.")>
    <InlineData("Password", "Passwort muss gesetzt sein.")>
    Public Sub DownloadNeedsSystemnameLoginnameAndPasswort(missing As String, message As String)
        Settings.Systemname = "SYS"
        Settings.Loginname = "praxis"
        Settings.Password = "geheim"
        ' The indexer sets the setting named by the string, blanking exactly one of the three
        ' required values. Systemname's message calls the field Mandantnummer.
        Settings(missing) = ""
        Settings.DownloadEnabled = True
        WithMainWindow(Sub(window)
                           Assert.Contains(message, window.WebServiceOutput.Text)
                           Assert.False(window.DownloadStartButton.Enabled)
                       End Sub)
    End Sub

End Class
