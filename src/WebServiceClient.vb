' Runs a background polling loop that pulls new appointment bookings from a SOAP web service and
' turns each into a GDT file in an exchange directory. The constructor starts the thread. The
' thread first checks the settings and probes the local patient database once. It then calls the
' service repeatedly until shutdown is flagged or the login is rejected. Each reply with new
' bookings is parsed into WebServiceTermin objects, matched to patient numbers by name and birth
' date, and written out. The last booking number and the next file suffix are saved in My.Settings
' so that a restart resumes where it stopped.
Imports System.Data.SqlClient
Public Class WebServiceClient
    ''' <summary>
    ''' Log lines are dropped when this is Nothing or disposed.
    ''' </summary>
    Private mainWindow As AgentMainWindow = Nothing
    Public signalHandle As Threading.AutoResetEvent = New Threading.AutoResetEvent(False)
    Private webServiceThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Set by shutdown from another thread and read only at the loop top and right after each
    ''' service call, so a running call or wait finishes first.
    ''' </summary>
    Private isShuttingDown As Boolean

    ''' <summary>
    ''' Invoke marshals the text to the window's thread and waits until the delegate returns; this
    ''' client goes along as the second argument.
    ''' </summary>
    Private Sub appendToOutput(ByRef output As String)
        If Not (IsNothing(mainWindow) OrElse mainWindow.IsDisposed) Then
            mainWindow.Invoke(mainWindow.webServiceDelegate, New Object() {output, Me})
        End If
    End Sub

    Public Sub New(ByRef mainWindow As AgentMainWindow)
        ' Process-wide setting, applied before the thread makes any HTTPS request.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        Me.mainWindow = mainWindow
        Me.webServiceThread = New Threading.Thread(AddressOf ServiceClientThreadProc)
        ' A background thread does not keep the process alive after the window closes.
        Me.webServiceThread.IsBackground = True
        Me.webServiceThread.Start()
    End Sub
    Public Sub shutdown()
        ' Only raises the flag; the worker notices it at its next check, which can come after a
        ' pending service call or a 60-second wait.
        Me.isShuttingDown = True
    End Sub
    Public Sub ServiceClientThreadProc()
        ' Missing settings end the thread here, before the database probe, and also skip the
        ' stopped notification at the end of this method.
        If String.IsNullOrEmpty(My.Settings.Systemname) Then
            appendToOutput("Keine Mandantennummer gesetzt. Bitte Einstellungen korrigieren.")
            Exit Sub
        End If

        If String.IsNullOrEmpty(My.Settings.Loginname) Then
            appendToOutput("Kein Loginname gesetzt. Bitte Einstellungen korrigieren.")
            Exit Sub
        End If

        If String.IsNullOrEmpty(My.Settings.Password) Then
            appendToOutput("Kein Passwort gesetzt. Bitte Einstellungen korrigieren.")
            Exit Sub
        End If

        appendToOutput("WebService-Client gestartet." & vbCrLf)

        ' SQL Server login built from the server, instance and credential settings; it is reused
        ' for the matching queries below.
        Dim connstr As String = "Server=" & My.Settings.IsynetServerName & "\" & My.Settings.IsynetInstanceName & ";User ID=" & My.Settings.IsynetUsername & ";Password=" & My.Settings.IsynetPassword
        Dim conn As SqlConnection = Nothing
        Dim cmd As SqlCommand = Nothing
        Dim rdr As SqlDataReader = Nothing
        Dim pingOK As Boolean = False
        Try
            conn = New SqlConnection(connstr)
            conn.Open()
            ' Counting patients only proves that the database opens and the table can be read; the
            ' count itself is discarded.
            Dim query = "select count(PublicNummer) from patient"
            cmd = New SqlCommand(query, conn)
            rdr = cmd.ExecuteReader()
            rdr.Read()
            pingOK = True
        Catch ex As Exception
            appendToOutput("Isynet-Datenbank kann nicht geöffnet werden: """ & ex.Message & """." & vbCrLf)
        Finally
            If Not rdr Is Nothing Then
                rdr.Close()
                rdr = Nothing
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
                cmd = Nothing
            End If
            ' conn stays Nothing when the connection string cannot be read.
            If conn IsNot Nothing AndAlso conn.State <> ConnectionState.Closed Then
                conn.Close()
                conn = Nothing
            End If
        End Try


        ' A failed probe skips all polling and goes straight to the stopped notification.
        If pingOK Then
            Dim reqParams As de.lorbevik.www.GDTRequestParameters = New de.lorbevik.www.GDTRequestParameters()
            ' Sent to the service as its own wait limit; the client call's Timeout below is 600000
            ' ms (ten minutes), far above these 95 seconds.
            Dim clientTimeoutInSeconds As Integer = 95

            With reqParams
                .systemName = My.Settings.Systemname
                .username = My.Settings.Loginname
                .password = My.Settings.Password
                ' A sync restart asks for bookings from the saved date on, with booking number 0;
                ' otherwise the request resumes after the last saved booking number.
                If My.Settings.SyncNeustartEnabled Then
                    .syncStartDateTime = My.Settings.SyncNeustartDateTime
                    .letzteTerminNr = 0
                Else
                    .syncStartDateTime = Nothing
                    .letzteTerminNr = My.Settings.LetzteTerminNr
                End If
                ' At most 100 bookings come back per call; further ones arrive on later polls as
                ' the resume point advances.
                .maxTermineProRequest = 100
                .userDefinedTimeoutInSeconds = clientTimeoutInSeconds
                .userDefinedLowerTimestampBound = Nothing
            End With

            Dim WEBSERVICE_ON As Integer = 0
            Dim webServiceUrl As String = Nothing
            ' With the flag fixed at 0, the URL is the base URL followed by the system name and
            ' the service path.
            If WEBSERVICE_ON = 1 Then
                webServiceUrl = "http://localhost/LorbevikGDTWebService/GDTService.asmx"
            Else
                webServiceUrl = My.Settings.WebServiceBaseUrl & My.Settings.Systemname & "/tlgdt/GDTService.asmx"
            End If

            ' An empty WebProxy sends the call directly rather than through a system proxy.
            Dim bookingService As New de.lorbevik.www.GDTService With {
                .Proxy = New System.Net.WebProxy(),
                .Url = webServiceUrl,
                .Timeout = 600000
            }

            ' The header is attached once; later steps change reqParams in place, so following
            ' calls carry the updated resume point.
            bookingService.GDTRequestParametersValue = reqParams

            If My.Settings.SyncNeustartEnabled Then
                appendToOutput("Synchronisationsneustart ab """ & My.Settings.SyncNeustartDateTime & """." & vbCrLf)
            Else
                appendToOutput("Synchronisation für Terminnummern nach " & My.Settings.LetzteTerminNr & "." & vbCrLf)
            End If

            While Not isShuttingDown
                ' Zero means poll again at once; any path that sets 60 makes the loop wait before
                ' the next call.
                Dim sleepSeconds As Integer = 0
                Dim servResult As String = Nothing

                Try
                    ' Blocking call that returns bookings or a status text; the app version is
                    ' passed along.
                    servResult = bookingService.receiveNewAppointments(My.Application.Info.Version.ToString())
                Catch exp As Exception
                    ' The inner message, when present, is logged in place of the outer one.
                    If Not exp.InnerException Is Nothing Then
                        appendToOutput("Es ist ein Fehler aufgetreten: """ & exp.InnerException.Message & """." & vbCrLf)
                    Else
                        appendToOutput("Es ist ein Fehler aufgetreten: """ & exp.Message & """." & vbCrLf)
                    End If
                    sleepSeconds = 60
                    mainWindow.trayIconError()
                    servResult = Nothing
                End Try

                ' A shutdown flagged during the call discards its result, so bookings fetched now
                ' are neither written nor saved.
                If isShuttingDown Then
                    Exit While
                End If
                If Not IsNothing(servResult) Then
                    ' Timeout means no new bookings arrived within the service's wait; the loop
                    ' calls again without a pause.
                    If (String.Compare(servResult, "Timeout") = 0) Then
                        mainWindow.trayIconNormal()
                    ElseIf (servResult.StartsWith("Fehler:")) Then
                        appendToOutput(servResult & vbCrLf)
                        sleepSeconds = 60
                        mainWindow.trayIconError()
                    ElseIf (String.Compare(servResult, "Exception occurred") = 0) Then
                        appendToOutput(servResult & vbCrLf)
                        sleepSeconds = 60
                        mainWindow.trayIconError()
                    Else
                        ' Rejected credentials end the loop and the thread instead of retrying
                        ' with the same settings.
                        If (String.Compare(servResult, "Anmeldeinformationen sind nicht korrekt.") = 0) Then
                            appendToOutput(servResult & vbCrLf)
                            mainWindow.trayIconError()
                            Exit While
                        ElseIf (servResult.Length >= 12 AndAlso String.Compare(servResult.Substring(0, 12), "Neue Termine") = 0) Then
                            ' The first line is a header; every further line is one tab-separated
                            ' booking. The last line's TerminNr becomes the resume point, so the
                            ' service's line order decides it. A header-only reply keeps the resume
                            ' point, and a sync restart stays on.
                            Dim lines = servResult.Split(vbLf)
                            ' Starting at 1 makes the loop skip the header line.
                            Dim linecount As Int64 = 1
                            Dim newestTerminNr As Int64

                            'Parse data lines into List of WebServiceTermin objects.
                            Dim termine As List(Of WebServiceTermin) = New List(Of WebServiceTermin)
                            For Each s In lines
                                If (linecount > 1) Then
                                    Dim termin As WebServiceTermin = New WebServiceTermin(s)
                                    newestTerminNr = termin.TerminNr
                                    termine.Add(termin)
                                End If
                                linecount += 1
                            Next

                            'Update status.
                            If termine.Count > 0 Then
                                ' The new resume point is saved before any file is written; if
                                ' writing fails below, the catch moves it back to the failing
                                ' booking.
                                My.Settings.LetzteTerminNr = newestTerminNr
                                My.Settings.SyncNeustartEnabled = False
                                My.Settings.Save()

                                ' Also updated in memory, so the next call in this run asks only
                                ' for later bookings.
                                reqParams.letzteTerminNr = newestTerminNr
                                reqParams.syncStartDateTime = Nothing
                            End If

                            'Look for matches between received Src-system Patientennummern and the Zielsystem.ZielPvsId
                            Try
                                ' One connection serves every booking's query. A failure in any
                                ' query ends matching for the remaining bookings, which keep empty
                                ' match lists and are still written.
                                conn = New SqlConnection(connstr)
                                conn.Open()
                                Dim terminQuery As String

                                For Each t In termine
                                    terminQuery = "select PublicNummer from patient where upper(Vorname) = upper(@vorname) and upper(name) = upper(@name)"
                                    ' Nothing for a Date is its minimum value, so this holds only
                                    ' when a birth date was parsed; e.g. 1970-03-05 adds Year =
                                    ' 1970, month = 3 and day = 5 as plain numbers.
                                    If t.Geburtsdatum > Nothing Then
                                        terminQuery = terminQuery & " and Year(geburtsdatum) = " & Year(t.Geburtsdatum) & "  and month(geburtsdatum) = " & Month(t.Geburtsdatum) & "  and day(geburtsdatum) = " & DateAndTime.Day(t.Geburtsdatum)
                                    End If
                                    cmd = New SqlCommand(terminQuery, conn)
                                    cmd.Parameters.AddWithValue("@vorname", t.Vorname)
                                    cmd.Parameters.AddWithValue("@name", t.Name)
                                    Try
                                        rdr = cmd.ExecuteReader()
                                        ' Every patient number returned is kept, so the list ends
                                        ' with zero, one or several candidates.
                                        While rdr.Read()
                                            t.PatientenNrMatches.Add(CType(rdr(0), Int64))
                                        End While
                                    Finally
                                        If Not rdr Is Nothing Then
                                            rdr.Close()
                                            rdr = Nothing
                                        End If
                                        If Not cmd Is Nothing Then
                                            cmd.Dispose()
                                            cmd = Nothing
                                        End If
                                    End Try
                                Next

                            Catch ex As Exception
                                appendToOutput(ex.Message & vbCrLf)
                                ' MsgBox runs on this worker thread and holds the loop until the
                                ' user closes it.
                                MsgBox(ex.Message)
                                mainWindow.trayIconError()
                            Finally
                                If conn.State <> ConnectionState.Closed Then
                                    conn.Close()
                                    conn = Nothing
                                End If
                            End Try

                            ' Suffix counter kept between runs; each booking takes the next free
                            ' three-digit suffix from 000 to 999.
                            Dim outputFileNumber As Integer = My.Settings.NextGdtOutputSuffixNumber
                            Dim originalOutputFileNumber As Integer
                            For Each t In termine
                                Try
                                    originalOutputFileNumber = outputFileNumber
                                    Dim newFilename As String = Nothing
                                    ' Tries suffixes in order, wrapping from 999 to 0, until a
                                    ' name is free or the counter is back where it began; e.g.
                                    ' start 998 with .998 taken and .999 free gives .999, and the
                                    ' next booking starts from 0.
                                    Do
                                        newFilename = My.Settings.GdtExchangeDirectory & "\" & My.Settings.ZielPvsId & My.Settings.AgentId & "." & outputFileNumber.ToString("000")
                                        outputFileNumber += 1
                                        If outputFileNumber > 999 Then
                                            outputFileNumber = 0
                                        End If
                                    Loop While (System.IO.File.Exists(newFilename) = True) And outputFileNumber <> originalOutputFileNumber

                                    ' Every slot is taken when even the last one tried exists.
                                    If System.IO.File.Exists(newFilename) Then
                                        Throw New System.Exception("No more file suffix slots available.")
                                    End If
                                    Dim sb As New System.Text.StringBuilder
                                    sb.Append("Neuer Termin am " & t.DatumZeit & "(" & t.AngelegtAm & ") für " & t.Name & " " & t.Vorname & ", PLZ: " & t.PLZ & IIf(t.Geburtsdatum > Nothing, ", Geb: " & t.Geburtsdatum.ToString("dd.MM.yyyy"), "") & ". ")
                                    ' All three branches write the file and only the log line
                                    ' differs; writeGdtOutputFile picks the patient number from
                                    ' the match count itself.
                                    If t.PatientenNrMatches.Count = 1 Then
                                        sb.Append("Exakter Patientennummernmatch auf " & t.PatientenNrMatches(0) & ".")
                                        t.writeGdtOutputFile(newFilename)
                                    ElseIf t.PatientenNrMatches.Count > 1 Then
                                        sb.Append("Mehrere mögliche Patitennummernmatches: ")
                                        For i = 0 To t.PatientenNrMatches.Count - 1
                                            If i > 0 Then
                                                sb.Append(", ")
                                            End If
                                            sb.Append(t.PatientenNrMatches(i))
                                        Next
                                        t.writeGdtOutputFile(newFilename)
                                    Else
                                        sb.Append("Keine Matches auf Patientennumer gefunden.")
                                        t.writeGdtOutputFile(newFilename)
                                    End If
                                    sb.Append(vbCrLf)
                                    appendToOutput(sb.ToString())
                                Catch ex As Exception
                                    ' This booking and the ones after it are not written: after the
                                    ' wait, the next poll fetches them again from this one on.
                                    My.Settings.LetzteTerminNr = t.TerminNr - 1
                                    My.Settings.Save()
                                    reqParams.letzteTerminNr = t.TerminNr - 1
                                    appendToOutput("Es ist ein Fehler aufgetreten: """ & ex.Message & """." & vbCrLf)
                                    sleepSeconds = 60
                                    mainWindow.trayIconError()
                                    Exit For
                                End Try
                            Next
                            ' The counter has already moved past every suffix tried, including one
                            ' for a booking that failed; it is saved only when it changed.
                            If My.Settings.NextGdtOutputSuffixNumber <> outputFileNumber Then
                                My.Settings.NextGdtOutputSuffixNumber = outputFileNumber
                                My.Settings.Save()
                            End If

                            ' Any error above set a wait, so the icon returns to normal only after
                            ' a batch with no errors.
                            If sleepSeconds = 0 Then
                                mainWindow.trayIconNormal()
                            End If
                        Else
                            ' Any other reply, including an unknown header, is logged in full and
                            ' retried after a wait.
                            appendToOutput("Unbekanntes Ergebnis:" & vbCrLf & servResult & vbCrLf)
                            sleepSeconds = 60
                            mainWindow.trayIconError()
                        End If
                    End If
                End If

                ' The wait is a plain sleep, so a shutdown during it is noticed only afterwards.
                If sleepSeconds > 0 Then
                    appendToOutput("Wartezeit vor nächstem Versuch: " & sleepSeconds & " Sekunden." & vbCrLf)
                    Threading.Thread.Sleep(sleepSeconds * 1000)
                End If
            End While
        End If
        ' Reached when the loop ends or the database probe fails, and tells the window that this
        ' client stopped.
        If Not (IsNothing(mainWindow) OrElse mainWindow.IsDisposed) Then
            mainWindow.Invoke(mainWindow.webServiceStoppedDelegate, New Object() {Me})
        End If
    End Sub
End Class
