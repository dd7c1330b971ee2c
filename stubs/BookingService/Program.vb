' Stand-in for the online booking service, which can't be had here: a SOAP 1.1 service on 127.0.0.1,
' on the port given on its command line, that answers receiveNewAppointments as GDTService.asmx does
' for the agent.
'   BookingService <port> <accounts file> <bookings file>
' The accounts file holds tab-separated lines "Systemname, username, password"; the Systemname is the
' first segment of the request's URL path. The bookings file holds one booking a line, its fields
' tab-separated in the order WebServiceTermin reads them (TerminNr, Vorname, Name, Strasse, PLZ, Ort,
' birth date, appointment, created, internal flag, optional Terminart). It is read again on every
' request, so a line added while the service runs is delivered.
Module Program

    Private accountsFile, bookingsFile As String

    Sub Main(args As String())
        accountsFile = args(1)
        bookingsFile = args(2)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Booking service stand-in listening on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim context = listener.GetContext()
            Dim request As New Threading.Thread(Sub() Answer(context)) With {.IsBackground = True}
            request.Start()
        Loop
    End Sub

    Private Sub Answer(context As HttpListenerContext)
        Try
            Dim soap As New XmlDocument()
            soap.Load(context.Request.InputStream)
            Dim field = Function(name As String) soap.SelectSingleNode("//*[local-name()='GDTRequestParameters']/*[local-name()='" & name & "']")?.InnerText
            If soap.SelectSingleNode("//*[local-name()='Body']/*[local-name()='receiveNewAppointments']") Is Nothing Then
                context.Response.StatusCode = 404
                context.Response.Close()
                Return
            End If
            Dim systemName = context.Request.Url.AbsolutePath.Split("/"c)(1)
            Dim result As String
            If Not File.ReadAllLines(accountsFile).Contains(String.Join(vbTab, systemName, field("username"), field("password"))) Then
                result = "Anmeldeinformationen sind nicht korrekt."
            Else
                result = NewAppointments(Long.Parse(field("letzteTerminNr")), XmlConvert.ToDateTime(field("syncStartDateTime"), XmlDateTimeSerializationMode.Unspecified),
                                         Integer.Parse(field("maxTermineProRequest")), Integer.Parse(field("userDefinedTimeoutInSeconds")))
            End If
            Dim answer = New XDocument(
                New XElement(XName.Get("Envelope", "http://schemas.xmlsoap.org/soap/envelope/"),
                    New XAttribute(XNamespace.Xmlns + "soap", "http://schemas.xmlsoap.org/soap/envelope/"),
                    New XElement(XName.Get("Body", "http://schemas.xmlsoap.org/soap/envelope/"),
                        New XElement(XName.Get("receiveNewAppointmentsResponse", "http://microsoft.com/webservices/"),
                            New XElement(XName.Get("receiveNewAppointmentsResult", "http://microsoft.com/webservices/"), result)))))
            Dim body = Text.Encoding.UTF8.GetBytes(answer.Declaration?.ToString() & answer.ToString(SaveOptions.DisableFormatting))
            context.Response.ContentType = "text/xml; charset=utf-8"
            context.Response.OutputStream.Write(body, 0, body.Length)
            context.Response.Close()
        Catch ex As Exception
            Console.WriteLine("Request failed: " & ex.Message)
            context.Response.StatusCode = 500
            context.Response.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The bookings after letzteTerminNr, or, with letzteTerminNr 0 and a sync start time, those created
    ''' from then on; ordered by TerminNr, at most max of them. With none it looks at the file every
    ''' second until the timeout, then answers "Timeout".
    ''' </summary>
    Private Function NewAppointments(letzteTerminNr As Long, syncStart As DateTime, max As Integer, timeoutSeconds As Integer) As String
        Dim deadline = DateTime.Now.AddSeconds(timeoutSeconds)
        Do
            Dim bookings = File.ReadAllLines(bookingsFile).Where(Function(line) line.Length > 0).Select(Function(line) line.Split(vbTab))
            Dim found = bookings.Where(Function(b) If(letzteTerminNr = 0 AndAlso syncStart > DateTime.MinValue,
                                                       DateTime.Parse(b(8), CultureInfo.InvariantCulture) >= syncStart,
                                                       Long.Parse(b(0)) > letzteTerminNr)) _
                                .OrderBy(Function(b) Long.Parse(b(0))).Take(max).Select(Function(b) String.Join(vbTab, b)).ToList()
            If found.Count > 0 Then
                Return "Neue Termine: " & found.Count & vbLf & String.Join(vbLf, found)
            End If
            If DateTime.Now >= deadline Then Return "Timeout"
            Threading.Thread.Sleep(1000)
        Loop
    End Function

End Module
