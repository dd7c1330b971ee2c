''' <summary>
''' The download job through the program's own WebServiceClient, started by the main window, against
''' the booking service and x.isynet stand-ins (with MariaDB) in stubs/.
''' </summary>
Public Class DownloadTests
    Implements IDisposable

    ''' <summary>
    ''' Each test gets its own exchange directory, so OutputFiles sees only the files that test
    ''' produced.
    ''' </summary>
    Private ReadOnly exchange As String = NewTempDirectory()
    ''' <summary>
    ''' The bookings file is a copy, so tests can rewrite it without touching stubs/bookings.tsv,
    ''' which other tests copy again.
    ''' </summary>
    Private ReadOnly bookings As String = Path.Combine(NewTempDirectory(), "bookings.tsv")
    Private ReadOnly standIns As New List(Of Process)

    Public Sub New()
        ResetSettings()
        Dim isynetPort = FreePort()
        Dim bookingPort = FreePort()
        File.Copy(RepositoryPath("stubs/bookings.tsv"), bookings)
        StartStandIn("IsynetServer", isynetPort)
        StartStandIn("BookingService", bookingPort, RepositoryPath("stubs/booking-accounts.tsv"), bookings)
        Settings("WebServiceBaseUrl") = "http://127.0.0.1:" & bookingPort & "/"
        Settings.GdtExchangeDirectory = exchange
        Settings.Systemname = "SYS"
        Settings.Loginname = "praxis"
        Settings.Password = "geheim"
        Settings.IsynetServerName = "127.0.0.1"
        Settings.IsynetInstanceName = "ISYNET," & isynetPort
        Settings.IsynetUsername = "caltario"
        Settings.IsynetPassword = "isynet"
        ' 99 is the patient number expected in the files for bookings that match no patient or
        ' match several.
        Settings.CatchAllPatientennummer = 99
        Settings.SyncNeustartEnabled = False
        Settings.DownloadEnabled = True
    End Sub

    Private Shared Function FreePort() As Integer
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
        Return port
    End Function

    ''' <summary>
    ''' Starts a stand-in of stubs/ and waits for the line saying that it listens.
    ''' </summary>
    Private Sub StartStandIn(name As String, ParamArray args As Object())
        Dim dll = RepositoryPath("stubs/" & name & "/bin/Debug/net10.0/" & name & ".dll")
        ' Each argument is put in quotes, so a temp path containing spaces stays one argument.
        Dim start As New ProcessStartInfo("dotnet", """" & dll & """ " & String.Join(" ", args.Select(Function(a) """" & a.ToString() & """"))) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Dim standIn = Process.Start(start)
        standIns.Add(standIn)
        Assert.Contains("listening", standIn.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each standIn In standIns
            standIn.Kill()
        Next
    End Sub

    Private Function OutputFiles() As String()
        ' The file names are sorted, so the arrays compare in a fixed order.
        Return Directory.GetFiles(exchange).Select(AddressOf Path.GetFileName).OrderBy(Function(f) f).ToArray()
    End Function

    <Fact>
    Public Sub NewBookingsBecomeGdtFilesForThePvs()
        WithMainWindow(Sub(window)
                           ' The three bookings in stubs/bookings.tsv become PVSTLG.001 to .003,
                           ' which leaves the next suffix at 4.
                           Assert.True(WaitUntil(Function() Settings.NextGdtOutputSuffixNumber = 4, 30), window.WebServiceOutput.Text)
                           Assert.Contains("Exakter Patientennummernmatch auf 1001.", window.WebServiceOutput.Text)
                           Assert.Contains("Mehrere mögliche Patitennummernmatches: 1003, 1004", window.WebServiceOutput.Text)
                           Assert.Contains("Keine Matches auf Patientennumer gefunden.", window.WebServiceOutput.Text)
                           ' 3 is the highest TerminNr delivered. The next poll asks for bookings
                           ' after 3, which is how the appended booking 4 is picked up.
                           Assert.Equal(3L, Settings.LetzteTerminNr)
                           ' A booking added afterwards comes with the next poll.
                           File.AppendAllText(bookings, "4" & vbTab & "Jürgen" & vbTab & "Müller" & vbTab & "Hauptstraße 5" & vbTab & "12345" & vbTab &
                                              "Bad Tölz" & vbTab & "1980-03-05" & vbTab & "2027-01-14T11:00:00" & vbTab & "2026-12-04T09:00:00" & vbTab & "false" & vbLf)
                           Assert.True(WaitUntil(Function() Settings.NextGdtOutputSuffixNumber = 5, 30), window.WebServiceOutput.Text)
                       End Sub)

        Assert.Equal({"PVSTLG.001", "PVSTLG.002", "PVSTLG.003", "PVSTLG.004"}, OutputFiles())
        Dim expected = {
            ({"1001", "Termin am 11.01.2027 um 09:30 via externer Buchung."}),
            ({"99", "Termin am 12.01.2027 um 14:00 für Patient Nr. 1003 oder Nr. 1004 via interner Buchung. Terminart: ""Vorsorge""."}),
            ({"99", "Termin am 13.01.2027 um 08:45 für Lisa Neumann, Ringstr. 7, 50667 Köln, Geburtstdatum: 15.06.1988 via externer Buchung."}),
            ({"1005", "Termin am 14.01.2027 um 11:00 via externer Buchung."})}
        Settings.ExplicitRequestNotRequired = True
        For i = 0 To 3
            Dim gdtPath = Path.Combine(exchange, OutputFiles()(i))
            Dim bytes = File.ReadAllBytes(gdtPath)
            Dim lines = Cp437.GetString(bytes).Split({vbCrLf}, StringSplitOptions.None)
            Assert.Equal("", lines.Last())
            For Each line In lines.Take(lines.Length - 1)
                Assert.DoesNotContain(vbLf, line)
                ' Each line starts with its own length in three digits, counting the CR LF. For
                ' example, "01380006301" has 11 characters, and 11 + 2 = 13 gives "013".
                Assert.Equal(line.Length + 2, Integer.Parse(line.Substring(0, 3)))
            Next
            ' The second line carries the whole file's byte count in five digits, which is why its
            ' own prefix is "014": 12 characters + 2.
            Assert.Equal({"01380006301", "0148100" & bytes.Length.ToString("00000")}, lines.Take(2))
            Dim fs = File.Open(gdtPath, FileMode.Open)
            Dim gdt As New GDTFileV1(fs, "Codepage 437")
            ' Field 3000 holds the matched patient number, or the catch-all 99, and field 6228
            ' holds the appointment text.
            Assert.Equal(expected(i), {gdt.getGdtRecordValue("3000"), gdt.getGdtRecordValue("6228")})
            Assert.Equal("Term", gdt.getGdtRecordValue("8402"))
        Next

        ' What the job stored was saved, so it is there when the settings are read again.
        Settings.Reload()
        ' After the appended booking, the saved resume point is 4 and the next suffix is 5.
        Assert.Equal(4L, Settings.LetzteTerminNr)
        Assert.Equal(5, Settings.NextGdtOutputSuffixNumber)
    End Sub

    <Fact>
    Public Sub WrongCredentialsEndPolling()
        Settings.Password = "falsch"
        WithMainWindow(Sub(window)
                           Assert.True(WaitUntil(Function() window.WebServiceOutput.Text.Contains("Download von Terminen beendet.")))
                           Assert.Contains("Anmeldeinformationen sind nicht korrekt.", window.WebServiceOutput.Text)
                           Assert.True(window.DownloadStartButton.Enabled)
                       End Sub)
        Assert.Empty(OutputFiles())
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub UnreachableDatabaseEndsPolling(passwordBreaksConnectionString As Boolean)
        ' There are two routes to the same failure. A ';' in the password splits the
        ' connection-string keywords, while a fresh FreePort gives a port with no listener.
        If passwordBreaksConnectionString Then Settings.IsynetPassword = "is;ynet" Else Settings.IsynetInstanceName = "ISYNET," & FreePort()
        WithMainWindow(Sub(window)
                           Assert.True(WaitUntil(Function() window.WebServiceOutput.Text.Contains("Download von Terminen beendet."), 60))
                           Assert.Contains("Isynet-Datenbank kann nicht geöffnet werden", window.WebServiceOutput.Text)
                       End Sub)
        Assert.Empty(OutputFiles())
    End Sub

    <Fact>
    Public Sub ReplyWithoutBookingsKeepsTheResumePoint()
        ' Starting from 3 means each poll must send 3. A reply with no bookings that moved the
        ' resume point would show up in a later request.
        Settings.LetzteTerminNr = 3
        Dim port = FreePort()
        Dim service As New Net.HttpListener()
        service.Prefixes.Add("http://127.0.0.1:" & port & "/")
        service.Start()
        Dim requests As New List(Of String)
        ' A service that answers every poll with the header line alone.
        Dim answering As New Threading.Thread(
            Sub()
                Dim reply = Text.Encoding.UTF8.GetBytes("<soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                    "<receiveNewAppointmentsResponse xmlns=""http://microsoft.com/webservices/""><receiveNewAppointmentsResult>Neue Termine: 0" &
                    "</receiveNewAppointmentsResult></receiveNewAppointmentsResponse></soap:Body></soap:Envelope>")
                Try
                    Do
                        Dim context = service.GetContext()
                        SyncLock requests
                            ' The list is filled on the listener thread while the test thread
                            ' reads it, hence the lock.
                            requests.Add(New StreamReader(context.Request.InputStream).ReadToEnd())
                        End SyncLock
                        context.Response.ContentType = "text/xml; charset=utf-8"
                        context.Response.OutputStream.Write(reply, 0, reply.Length)
                        context.Response.Close()
                    Loop
                Catch ex As Exception
                    ' The listener was stopped.
                End Try
            End Sub) With {.IsBackground = True}
        answering.Start()
        Settings("WebServiceBaseUrl") = "http://127.0.0.1:" & port & "/"
        WithMainWindow(Sub(window)
                           ' Waiting for three requests ensures that at least two came after an
                           ' empty reply. The third request must still ask for bookings after 3.
                           Assert.True(WaitUntil(Function() requests.Count >= 3), window.WebServiceOutput.Text)
                       End Sub)
        ' Stop makes GetContext throw, and the Catch ends the answering thread.
        service.Stop()
        Assert.Equal(3L, Settings.LetzteTerminNr)
        SyncLock requests
            Assert.Contains("<letzteTerminNr>3</letzteTerminNr>", requests(2))
        End SyncLock
    End Sub

    <Fact>
    Public Sub BookingsThatCannotBeWrittenAreFetchedAgain()
        File.WriteAllText(bookings, "")
        WithMainWindow(Sub(window)
                           Assert.True(WaitUntil(Function() window.WebServiceOutput.Text.Contains("Synchronisation für Terminnummern nach 0.")), window.WebServiceOutput.Text)
                           ' The exchange directory goes away while the service has no bookings yet.
                           Directory.Delete(exchange)
                           File.Copy(RepositoryPath("stubs/bookings.tsv"), bookings, True)
                           Assert.True(WaitUntil(Function() window.WebServiceOutput.Text.Contains("Wartezeit vor nächstem Versuch: 60 Sekunden."), 30), window.WebServiceOutput.Text)
                           Assert.Contains("Es ist ein Fehler aufgetreten:", window.WebServiceOutput.Text)
                       End Sub)
        Settings.Reload()
        ' The bookings could not be written, so the saved resume point stays 0 and the same
        ' bookings are requested again.
        Assert.Equal(0L, Settings.LetzteTerminNr)
    End Sub

    <Fact>
    Public Sub CatchAllZeroWritesNoFileForAnUnmatchedBooking()
        Settings.CatchAllPatientennummer = 0
        ' Only the Neumann booking is kept. It is the one that matches no patient, which got
        ' catch-all 99 in NewBookingsBecomeGdtFilesForThePvs.
        File.WriteAllLines(bookings, File.ReadAllLines(bookings).Where(Function(line) line.Contains("Neumann")))
        WithMainWindow(Sub(window)
                           ' The resume point still moves to this booking's TerminNr 3, even
                           ' though no file is written for it.
                           Assert.True(WaitUntil(Function() Settings.LetzteTerminNr = 3))
                           Assert.True(WaitUntil(Function() window.WebServiceOutput.Text.Contains("Keine Matches auf Patientennumer gefunden.")))
                       End Sub)
        Assert.Empty(OutputFiles())
    End Sub

    <Fact>
    Public Sub SuffixSkipsExistingFilesAndWrapsAfter999()
        ' Starting at 998 with .999 occupied, the three bookings go to .998, skip .999, wrap to
        ' .000 and .001, and leave the next suffix at 2.
        Settings.NextGdtOutputSuffixNumber = 998
        File.WriteAllText(Path.Combine(exchange, "PVSTLG.999"), "unread")
        WithMainWindow(Sub(window)
                           Assert.True(WaitUntil(Function() Settings.NextGdtOutputSuffixNumber = 2, 30), window.WebServiceOutput.Text)
                       End Sub)
        Assert.Equal({"PVSTLG.000", "PVSTLG.001", "PVSTLG.998", "PVSTLG.999"}, OutputFiles())
        ' The existing .999 file is skipped, not overwritten.
        Assert.Equal("unread", File.ReadAllText(Path.Combine(exchange, "PVSTLG.999")))
    End Sub

End Class
