''' <summary>
''' The upload job through the program's own DirectoryWatcher, started by the main window, with the
''' browser stand-in stubs/xdg-open recording the URLs it is given.
''' </summary>
Public Class UploadTests

    ''' <summary>
    ''' Each test instance gets its own exchange folder and URL file, so tests never see each
    ''' other's files.
    ''' </summary>
    Private ReadOnly exchange As String = NewTempDirectory()
    Private ReadOnly browserFile As String = Path.Combine(NewTempDirectory(), "urls.txt")

    Private Const BookingPage = "https://www.booking.example/SYS/intern/termin_new.aspx?GDT_NeuTerminManuell=1"

    Public Sub New()
        ResetSettings()
        Settings.GdtExchangeDirectory = exchange
        Settings.Systemname = "SYS"
        Settings.UploadEnabled = True
        Dim stubs = RepositoryPath("stubs")
        ' PATH persists across tests in the process, so the stubs folder is put in front only
        ' once; because it comes first, its xdg-open is found before any other.
        If Not Environment.GetEnvironmentVariable("PATH").StartsWith(stubs) Then
            Environment.SetEnvironmentVariable("PATH", stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        End If
        ' BrowserUrls reads back the file named by this variable.
        Environment.SetEnvironmentVariable("CALTARIO_BROWSER_FILE", browserFile)
    End Sub

    Private Function BrowserUrls() As String()
        ' If the file does not exist, no URL was opened, and an empty array is returned.
        Return If(File.Exists(browserFile), File.ReadAllLines(browserFile), New String() {})
    End Function

    ''' <summary>
    ''' Moves a finished file in, as a PVS does, so the watcher never sees it half written.
    ''' </summary>
    Private Sub Drop(name As String, content As Byte())
        Dim staging = Path.Combine(NewTempDirectory(), name)
        File.WriteAllBytes(staging, content)
        File.Move(staging, Path.Combine(exchange, name))
    End Sub

    Private Function Gdt2() As Byte()
        ' The expected URL is built from these fields: 3100 "von" is joined to 3101 to give the
        ' Nachname "von Müller", 05031980 becomes 5.3.1980, and 31101 gives Herr.
        Return GdtBytes(Cp437, "80006302", "810000000", "92062", "921802.10", "300012345", "3101Müller", "3102Jürgen",
                        "3100von", "310305031980", "31101", "310612345 Bad Tölz", "3107Hauptstraße 5")
    End Function

    Private Function Gdt3() As Byte()
        ' The 8201 values are the line counts of the objects (6, 10, 3), and 8202 counts all 22
        ' lines. PLZ and Ort come from 3112 and 3113 here, not from 3106.
        Return GdtBytes(Cp437, "80006302", "810000000",
                        "8200Obj_Kopfdaten", "92183.00", "91062", "8315TLG", "8316PVS", "82016",
                        "8200Obj_Patient", "30004711", "3101Schröder", "3102Anna", "310307111975", "31102",
                        "3107Lindenweg 2", "311280331", "3113München", "820110",
                        "8200Obj_Terminanfrage", "42001", "82013", "820222")
    End Function

    <Fact>
    Public Sub IncomingFilesOpenTheBookingPageAndAreArchived()
        Dim archive = NewTempDirectory()
        Settings.GdtArchiveDirectory = archive
        File.WriteAllBytes(Path.Combine(exchange, "TLGPVS.GDT"), Gdt2())
        ' TLGPVS.01 is written as well but never taken, while TLGPVS.001 and lower-case tlgpvs.002
        ' are; it is the one file left at the end.
        File.WriteAllBytes(Path.Combine(exchange, "TLGPVS.01"), Gdt2())
        ' Each file is dropped once the one before has been archived.
        Dim archived = Function(count As Integer) WaitUntil(Function() Directory.GetFiles(archive).Length = count)
        WithMainWindow(Sub(window)
            ' The file already there is taken by the scan at start.
            Assert.True(archived(1), window.DirectoryOutput.Text)
            Drop("TLGPVS.001", Gdt3())
            Assert.True(archived(2), window.DirectoryOutput.Text)
            Drop("tlgpvs.002", GdtBytes(Cp437, "80006302", "810000000", "921801.00", "3101Meier", "3102Karl",
                                        "310301021990", "31101", "310610115 Berlin", "3107Torstr. 1", "8402Term"))
            Assert.True(archived(3), window.DirectoryOutput.Text)
            Drop("pat.bdt", GdtBytes(Cp437, "80006100", "810000000", "3101Huber", "3102Eva", "310331121960",
                                     "31102", "310620095 Hamburg", "3107Kai 3"))
            Assert.True(archived(4), window.DirectoryOutput.Text)
            Assert.Contains("Datei ""pat.bdt wurde erfolgreich bearbeitet und wird nach", window.DirectoryOutput.Text)
        End Sub)

        ' Non-ASCII characters are percent-encoded as UTF-8 in lower-case hex (ü as %c3%bc, ß as
        ' %c3%9f), and spaces become +.
        Assert.Equal({
            BookingPage & "&GDT_Anrede=Herr&GDT_Vorname=J%c3%bcrgen&GDT_Nachname=von+M%c3%bcller&GDT_Geburtsdatum=5.3.1980&GDT_Strasse=Hauptstra%c3%9fe+5&GDT_PLZ=12345&GDT_Ort=Bad+T%c3%b6lz&GDT_Telefon=&GDT_EMail=",
            BookingPage & "&GDT_Anrede=Frau&GDT_Vorname=Anna&GDT_Nachname=Schr%c3%b6der&GDT_Geburtsdatum=7.11.1975&GDT_Strasse=Lindenweg+2&GDT_PLZ=80331&GDT_Ort=M%c3%bcnchen&GDT_Telefon=&GDT_EMail=",
            BookingPage & "&GDT_Anrede=Herr&GDT_Vorname=Karl&GDT_Nachname=Meier&GDT_Geburtsdatum=1.2.1990&GDT_Strasse=Torstr.+1&GDT_PLZ=10115&GDT_Ort=Berlin&GDT_Telefon=&GDT_EMail=",
            BookingPage & "&GDT_Anrede=Frau&GDT_Vorname=Eva&GDT_Nachname=Huber&GDT_Geburtsdatum=31.12.1960&GDT_Strasse=Kai+3&GDT_PLZ=20095&GDT_Ort=Hamburg&GDT_Telefon=&GDT_EMail="
        }, BrowserUrls())
        ' Archived under name and timestamp; the file whose name does not fit stays.
        Assert.Contains(Directory.GetFiles(archive), Function(f) Path.GetFileName(f) Like "TLGPVS_####-##-##-##-##-##.GDT")
        Assert.Equal({"TLGPVS.01"}, Directory.GetFiles(exchange).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub WithoutArchiveDirectoryTheFileIsDeleted()
        WithMainWindow(Sub(window)
            Drop("TLGPVS.GDT", Gdt2())
            ' With no archive folder set, success shows as the exchange folder becoming empty.
            Assert.True(WaitUntil(Function() Directory.GetFiles(exchange).Length = 0))
            Assert.Contains("Datei ""TLGPVS.GDT wurde erfolgreich bearbeitet und wird gelöscht.", window.DirectoryOutput.Text)
        End Sub)
        Assert.Single(BrowserUrls())
    End Sub

    <Fact>
    Public Sub FileThatFailsIsReportedAndStays()
        WithMainWindow(Sub(window)
            ' Satzart 6301 under default settings, so the parse error reaches the upload pane.
            Drop("TLGPVS.003", GdtBytes(Cp437, "80006301", "810000000", "921802.10", "3101Meier"))
            Assert.True(WaitUntil(Function() window.DirectoryOutput.Text.Contains("Satzart ""6301"" gefunden, nur Satzart 6302 ist implementiert.")))
        End Sub)
        ' A refused file opens no browser and is not removed.
        Assert.Empty(BrowserUrls())
        Assert.True(File.Exists(Path.Combine(exchange, "TLGPVS.003")))
    End Sub

    <Fact>
    Public Sub FileThatCannotBeArchivedIsReportedAndStays()
        Dim archive = NewTempDirectory()
        Settings.GdtArchiveDirectory = archive
        WithMainWindow(Sub(window)
            ' The archive directory goes away while the program runs.
            Directory.Delete(archive)
            Drop("TLGPVS.GDT", Gdt2())
            Assert.True(WaitUntil(Function() window.DirectoryOutput.Text.Contains("Datei ""TLGPVS.GDT"" kann nicht verschoben werden:")), window.DirectoryOutput.Text)
        End Sub)
        Assert.True(File.Exists(Path.Combine(exchange, "TLGPVS.GDT")))
    End Sub

End Class
