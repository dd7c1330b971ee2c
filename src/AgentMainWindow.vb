' Main window of a background agent that runs two independent jobs and shows each job's progress
' in its own output box: a download handled by a WebServiceClient and an upload handled by a
' DirectoryWatcher. When the window is first shown, it refuses to run as a second instance, wires
' the output delegates, and auto-starts whichever jobs the settings enable and
' ConfigurationWindow's checks accept. The fields serviceClient and watcher double as the running
' flags: the start methods create them, the stop methods clear them, and the buttons are enabled
' to match. Directory output is also written to a daily log file, and a tray icon with its own
' menu lets the user restore the hidden window or quit.
Imports System.Windows
Imports System.Security.Permissions
Imports System.Diagnostics
Imports System.Web.Services.Protocols
Imports System.IO
Imports System.Reflection

Public Class AgentMainWindow
    ''' <summary>
    ''' This and the two other public delegates are assigned only in AgentMainWindow_Shown, so they
    ''' stay Nothing until the window has been shown, and also when a second instance is detected.
    ''' </summary>
    Public directoryDelegate As [Delegate] = Nothing
    ''' <summary>
    ''' Not Nothing exactly while the upload job runs; isUploadActive reads it and stopUpload clears
    ''' it.
    ''' </summary>
    Private watcher As DirectoryWatcher = Nothing

    Public webServiceDelegate As [Delegate] = Nothing
    ''' <summary>
    ''' The current download client, or Nothing when none runs. Callbacks compare their client
    ''' against this reference, so a client that was replaced or stopped is ignored.
    ''' </summary>
    Private serviceClient As WebServiceClient = Nothing
    Public webServiceStoppedDelegate As [Delegate] = Nothing

    Private logFileStream As FileStream = Nothing
    Private logFileWriter As StreamWriter = Nothing
    ''' <summary>
    ''' The day the open log file belongs to; appendToLogFile compares it with Date.Today to roll
    ''' over to a new file.
    ''' </summary>
    Private logFileStreamDate As Date = Nothing

    ''' <summary>
    ''' Kept so the settings menu reuses one configuration window instead of opening a new one on
    ''' every click.
    ''' </summary>
    Private configWin As ConfigurationWindow = Nothing

    Private Sub CaltaRio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    Private Sub Panel1_Paint(sender As Object, e As PaintEventArgs)
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub Panel1_Paint_1(sender As Object, e As PaintEventArgs)

    End Sub

    Private Sub SplitContainer1_SplitterMoved(sender As Object, e As SplitterEventArgs) Handles SplitContainer1.SplitterMoved

    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles DownloadStartButton.Click

    End Sub

    Private Sub InfoZuLorbevikGDTAgemtToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InfoZuLorbevikGDTAgemtToolStripMenuItem.Click

    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    ''' <summary>
    ''' Uses a 24-hour clock with zero-padded fields from year down to seconds, so timestamp
    ''' prefixes in the output boxes and the log file sort textually in time order.
    ''' </summary>
    Private Function getLogTimestamp() As String
        Return Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    ''' <summary>
    ''' Only directory output is also written to the log file, and that write still happens after
    ''' the window is disposed, when the text box is skipped.
    ''' </summary>
    Public Sub appendToDirectoryOutput(ByRef output As String)
        If Not IsDisposed Then
            DirectoryOutput.AppendText("[" + getLogTimestamp() + "] " + output)
        End If
        appendToLogFile(output)
    End Sub

    Private Sub appendToWebServiceOutput(ByRef output As String)
        If Not IsDisposed Then
            WebServiceOutput.AppendText("[" + getLogTimestamp() + "] " + output)
        End If
    End Sub

    ''' <summary>
    ''' Used through webServiceDelegate. Output from a client that is no longer current, such as one
    ''' still reporting after a restart, is dropped.
    ''' </summary>
    Public Sub appendToWebServiceOutputFromRemote(ByRef output As String, ByRef client As WebServiceClient)
        If (client Is serviceClient) Then
            appendToWebServiceOutput(output)
        End If
    End Sub

    Public Function isDownloadActive() As Boolean
        Return serviceClient IsNot Nothing
    End Function

    Protected Sub startDownload()
        ' verifyDownloadParameters returns Nothing when the settings are usable and otherwise text
        ' that is printed as the reason. In that case the start button stays disabled until
        ' configurationHasChanged finds the settings valid again.
        Dim download = ConfigurationWindow.verifyDownloadParameters()
        If download Is Nothing Then
            If serviceClient Is Nothing Then
                serviceClient = New WebServiceClient(Me)
                DownloadStartButton.Enabled = False
                DownloadStopButton.Enabled = True
            Else
                MsgBox("Download bereits aktiv.")
            End If
        Else
            DownloadStartButton.Enabled = False
            appendToWebServiceOutput(download + vbNewLine)
        End If
    End Sub

    ''' <summary>
    ''' The identity check makes repeated calls harmless: stopDownload calls this directly, and a
    ''' later call with the same client finds serviceClient already cleared and does nothing.
    ''' </summary>
    Public Sub webserviceWasStopped(ByRef stoppedServiceReference As WebServiceClient)
        If (stoppedServiceReference Is serviceClient) Then
            serviceClient = Nothing
            DownloadStartButton.Enabled = True
            DownloadStopButton.Enabled = False
            appendToWebServiceOutput("Download von Terminen beendet." + vbNewLine)
        End If
    End Sub

    Protected Sub stopDownload()
        If (serviceClient IsNot Nothing) Then
            ' The client is told to shut down before the reference is cleared. Clearing goes
            ' through webserviceWasStopped, so the button states and the end message are handled
            ' in one place.
            serviceClient.shutdown()
            webserviceWasStopped(serviceClient)
        End If

    End Sub

    Public Function isUploadActive() As Boolean
        Return watcher IsNot Nothing
    End Function

    Protected Sub startUpload()
        Dim upload = ConfigurationWindow.verifyUploadParameters()
        If upload Is Nothing Then
            If watcher Is Nothing Then
                watcher = New DirectoryWatcher(Me)
                UploadStartButton.Enabled = False
                UploadStopButton.Enabled = True
            Else
                MsgBox("Upload bereits aktiv.")
            End If
        Else
            UploadStartButton.Enabled = False
            appendToDirectoryOutput(upload + vbNewLine)
        End If

    End Sub

    Private Sub stopUpload()
        If Not IsNothing(watcher) Then
            ' The watcher is only signalled and the reference is dropped at once; the job is
            ' reported as ended without waiting for the watcher to finish.
            watcher.signalHandle.Set()
            watcher = Nothing
            appendToDirectoryOutput("Auswertung von PVS-Dateien beendet." + vbNewLine)
            UploadStartButton.Enabled = True
            UploadStopButton.Enabled = False
        End If
    End Sub

    Protected Sub AgentMainWindow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Counts processes whose name matches the entry assembly's file name. This process is
        ' among them, so a count above one means another instance is running; for example, two
        ' running copies give 2.
        Dim nbProcess As Integer = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(Assembly.GetEntryAssembly().Location)).Count
        ' Under Mono every program's process is named after Mono; its command line names the exe.
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Dim exeName As String = System.IO.Path.GetFileName(Assembly.GetEntryAssembly().Location)
            nbProcess = 0
            ' /proc/<pid>/cmdline holds a process's arguments separated by NUL characters. A
            ' process counts once if any of its arguments has this exe's file name, and the
            ' current process is counted too.
            For Each otherProcess In Process.GetProcesses()
                Try
                    If File.ReadAllText("/proc/" & otherProcess.Id & "/cmdline").Split(ChrW(0)).Any(Function(arg) System.IO.Path.GetFileName(arg) = exeName) Then nbProcess += 1
                Catch ex As IOException
                    ' The process ended after it was listed.
                End Try
            Next
        End If
        If nbProcess > 1 Then
            MsgBox("Der Lorbevik GDT-Agent ist bereits aktiv.")
            ' Posted: Mono raises Shown inside the constructor, which would go on with the form that Exit closes.
            BeginInvoke(New MethodInvoker(AddressOf System.Windows.Forms.Application.Exit))
            Return
        End If

        ' The delegates are created only after the single-instance check, so a second instance
        ' that is closing never exposes them.
        directoryDelegate = New Globals.DirectoryOutputDelegate(AddressOf appendToDirectoryOutput)
        webServiceDelegate = New Globals.WebServiceOutputDelegate(AddressOf appendToWebServiceOutputFromRemote)
        webServiceStoppedDelegate = New Globals.WebServiceStoppedDelegate(AddressOf webserviceWasStopped)
        DownloadStopButton.Enabled = False
        UploadStopButton.Enabled = False

        ' Both checks run before anything starts, so a start button is disabled for invalid
        ' settings whether or not its job is set to auto-start.
        Dim upload = ConfigurationWindow.verifyUploadParameters()
        Dim download = ConfigurationWindow.verifyDownloadParameters()

        If upload IsNot Nothing Then
            UploadStartButton.Enabled = False
        End If
        If download IsNot Nothing Then
            DownloadStartButton.Enabled = False
        End If

        ' Disabled jobs and invalid settings are reported in the job's output box rather than in a
        ' dialog, so startup never waits for the user.
        If My.Settings.DownloadEnabled Then
            If download Is Nothing Then
                startDownload()
            Else
                appendToWebServiceOutput(download + vbNewLine)
            End If
        Else
            appendToWebServiceOutput("Termin-Download deaktiviert, wird nicht gestartet." + vbNewLine)
        End If

        If My.Settings.UploadEnabled Then
            If upload Is Nothing Then
                startUpload()
            Else
                appendToDirectoryOutput(upload + vbNewLine)
            End If
        Else
            appendToDirectoryOutput("PVS-Auswertung deaktiviert, wird nicht gestartet." + vbNewLine)
        End If

        ' Hiding happens after both services are started, so starting minimized does not delay
        ' them. It is posted: Mono raises Shown inside the constructor, before the command line
        ' is read, and Application.Run shows the window again.
        BeginInvoke(New MethodInvoker(Sub() If My.Application.startMinimized Then Visible = False))

        ' The tray menu is built in code. Its Beenden item stops both jobs before closing, and the
        ' other item restores the window.
        Dim showLorbevikGdt1 As ToolStripMenuItem = New ToolStripMenuItem("Lorbevik-GDT anzeigen", Nothing, New EventHandler(AddressOf showLorbevikGDT_Click))
        Dim seperator1 As ToolStripSeparator = New ToolStripSeparator()
        Dim beenden1 As ToolStripMenuItem = New ToolStripMenuItem("Beenden", Nothing, New EventHandler(AddressOf beenden_Click))
        Dim cms As ContextMenuStrip = New ContextMenuStrip()
        cms.Items.AddRange(New ToolStripItem() {showLorbevikGdt1, seperator1, beenden1})
        NotifyIcon1.Icon = My.Resources.connect0
        NotifyIcon1.ContextMenuStrip = cms
        NotifyIcon1.Text = "Lorbevik-GDT"
        NotifyIcon1.Visible = True

    End Sub

    ' The download thread calls these two. The icon is changed on the window's thread: Mono disposes
    ' the previous bitmap on the calling thread while the tray may be painting it. As with the
    ' output, a call after the window is disposed is dropped.
    Public Sub trayIconNormal()
        If Not IsDisposed Then Invoke(New MethodInvoker(Sub() NotifyIcon1.Icon = My.Resources.connect0))
    End Sub

    Public Sub trayIconError()
        If Not IsDisposed Then Invoke(New MethodInvoker(Sub() NotifyIcon1.Icon = My.Resources.connect3))
    End Sub

    ''' <summary>
    ''' Stops both jobs before Close. The closing handler then calls shutdown again, which finds
    ''' nothing running and does nothing.
    ''' </summary>
    Public Sub beenden_Click(sender As Object, e As EventArgs)
        shutdown()
        Close()
    End Sub

    Public Sub showLorbevikGDT_Click(sender As Object, e As EventArgs)
        Visible = True
        WindowState = FormWindowState.Normal
    End Sub

    ''' <summary>
    ''' Making the window visible and restoring WindowState together undo the hide that
    ''' sizeChangedHandler performs on minimize.
    ''' </summary>
    Public Sub notifyicon1_Click(sender As Object, e As EventArgs) Handles NotifyIcon1.MouseClick
        Me.BringToFront()
        Me.Visible = True
        Me.WindowState = FormWindowState.Normal
    End Sub

    Protected Sub BeendenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles BeendenToolStripMenuItem.Click
        shutdown()
        ' The log writer is closed here as well as in the closing handler; setting it to Nothing
        ' makes the second check skip it.
        If (logFileWriter IsNot Nothing) Then
            logFileWriter.Close()
            logFileWriter = Nothing
        End If
        Close()
    End Sub

    Protected Sub EinstellungenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles EinstellungenToolStripMenuItem.Click
        ' A configuration window that was closed is disposed, so a new one is created; otherwise
        ' the existing one is shown again.
        If IsNothing(configWin) OrElse configWin.IsDisposed Then
            configWin = New ConfigurationWindow(Me)
        End If
        configWin.Show()
    End Sub

    Protected Sub InfoZuCaltarioToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles InfoZuLorbevikGDTAgemtToolStripMenuItem.Click
        Dim idlg As New InfoDialog()
        idlg.ShowDialog()
    End Sub

    Public Sub shutdown()
        stopDownload()
        stopUpload()
    End Sub

    ''' <summary>
    ''' Runs for every close path, including the tray menu, the window menu and the window's own
    ''' close box, so the jobs stop and the log is closed whichever way the agent exits.
    ''' </summary>
    Protected Sub AgentMainWindow_Closing(sender As Object, e As EventArgs) Handles Me.FormClosing
        shutdown()
        ' Mono does not add NotifyIcon1 to components, so the form's Dispose leaves it in the tray,
        ' and its finalizer then hangs the exit.
        NotifyIcon1.Dispose()
        If (logFileWriter IsNot Nothing) Then
            logFileWriter.Close()
            logFileWriter = Nothing
        End If
    End Sub

    Private Sub sizeChangedHandler(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        ' Minimizing hides the window, leaving only the tray icon; any other window state makes it
        ' visible again.
        Visible = WindowState <> FormWindowState.Minimized
    End Sub

    Protected Sub StartWebService_Click(sender As Object, e As EventArgs) Handles DownloadStartButton.Click
        startDownload()
    End Sub

    Protected Sub StopWebService_Click(sender As Object, e As EventArgs) Handles DownloadStopButton.Click
        stopDownload()
    End Sub

    Protected Sub UploadStartButton_Click(sender As Object, e As EventArgs) Handles UploadStartButton.Click
        startUpload()
    End Sub

    Protected Sub UploadStopButton_Click(sender As Object, e As EventArgs) Handles UploadStopButton.Click
        stopUpload()
    End Sub

    ''' <summary>
    ''' A running job is restarted so it picks up the new settings. If the restart fails validation,
    ''' startUpload or startDownload disables its start button and prints the reason. An idle job
    ''' only has its start button re-enabled, and only when its settings now pass.
    ''' </summary>
    Public Sub configurationHasChanged()
        If isUploadActive() Then
            stopUpload()
            startUpload()
        ElseIf ConfigurationWindow.verifyUploadParameters() Is Nothing Then
            UploadStartButton.Enabled = True
        End If

        If isDownloadActive() Then
            stopDownload()
            startDownload()
        ElseIf ConfigurationWindow.verifyDownloadParameters() Is Nothing Then
            DownloadStartButton.Enabled = True
        End If

    End Sub

    Private Sub clearOldLogfiles()
        If Not String.IsNullOrEmpty(My.Settings.GdtLogDirectory) Then

            Dim di As New DirectoryInfo(My.Settings.GdtLogDirectory)

            For Each fsi As FileSystemInfo In di.GetFiles("gdt-agent-*.txt")
                ' Days counts whole days only, so a log file created 30 days and 23 hours ago is
                ' kept. Only the agent's own log files are checked, by creation time; anything else
                ' in the directory stays.
                If (Now - fsi.CreationTime).Days > 30 Then
                    fsi.Delete()
                End If
            Next
        End If
    End Sub

    Private Sub appendToLogFile(ByRef output As String)
        If My.Settings.GdtLoggingEnabled Then
            ' A new file is opened on the first write and on the first write of each new day. For
            ' example, a write just after midnight closes the previous day's writer, prunes old
            ' logs and opens a file named for today. Because the file opens in append mode, a
            ' restart on the same day continues that day's file.
            If logFileWriter Is Nothing OrElse Not logFileStreamDate.Equals(Date.Today) Then
                If logFileWriter IsNot Nothing Then
                    logFileWriter.Close()
                End If
                clearOldLogfiles()
                ' The yyyy-MM-dd date in the name matches the gdt-agent-*.txt pattern that
                ' clearOldLogfiles searches, so these files are the ones it prunes.
                Dim logfilePath As String = My.Settings.GdtLogDirectory + "\gdt-agent-" + Today.ToString("yyyy-MM-dd") + ".txt"
                ' Readers may open the log while the agent runs, and every line is written at once.
                logFileStream = System.IO.File.Open(logfilePath, FileMode.Append, FileAccess.Write, FileShare.Read)
                logFileStreamDate = Date.Today
                logFileWriter = New StreamWriter(logFileStream) With {.AutoFlush = True}
            End If
            ' Each write gets its own timestamp prefix, and callers supply the trailing newline.
            logFileWriter.Write("[" + getLogTimestamp() + "] " + output)
        End If
    End Sub

End Class
