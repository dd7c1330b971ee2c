Imports System.Threading
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web

''' <summary>
''' Scans the exchange directory once at start-up, then on a separate thread reacts to every newly
''' created file by rescanning the whole directory.
''' </summary>
Public Class DirectoryWatcher

    Private directoryWatcherThread As Thread = Nothing
    Private mainWindow As AgentMainWindow = Nothing
    ''' <summary>
    ''' Setting this handle ends DirectoryWatcherThreadProc, which then stops the FileSystemWatcher
    ''' events.
    ''' </summary>
    Public signalHandle As New AutoResetEvent(False)
    Private incomingPattern As Regex = Nothing
    Private incomingPatternOptions As RegexOptions = RegexOptions.IgnoreCase
    Private outgoingPattern As Regex = Nothing
    Private showNonMatchingFiles As Boolean = True

    ' See http://stackoverflow.com/questions/8579837/foreground-another-application
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Long) As Long

    ''' <summary>
    ''' Messages are dropped while no main window exists or after it is disposed. Invoke runs the
    ''' delegate on the UI thread and waits until it returns.
    ''' </summary>
    Private Sub appendToOutput(ByRef output As String)
        If IsNothing(Me.mainWindow) Then
            Return
        End If
        If Me.mainWindow.IsDisposed Then
            Return
        End If
        Me.mainWindow.Invoke(mainWindow.directoryDelegate, output)
    End Sub

    Public Sub New(ByRef mainWindow As AgentMainWindow)
        Dim patternString As String

        ' Save reference to application's main window
        Me.mainWindow = mainWindow

        appendToOutput("DirectoryWatcher gestartet." + vbCrLf)

        appendToOutput("Verzeichnisname: """ + My.Settings.GdtExchangeDirectory + """." + vbCrLf)

        ' Construct regular expression for incoming GDT files

        patternString = "(pat\.bdt|" + My.Settings.AgentId + My.Settings.ZielPvsId + "\.((GDT)|([0-9]{3})))$"
        ' Matching is case-insensitive and anchored only at the end of the full path. With AgentId
        ' plus ZielPvsId giving "XY12", both "XY12.GDT" and "XY12.001" match, but "XY12.01" does
        ' not.
        Me.incomingPattern = New Regex(patternString, Me.incomingPatternOptions)

        ' Evaluate all files in directory, sorted by creation date
        evaluateFileInGdtExchangeDirectory()

        ' Start monitor thread
        Me.directoryWatcherThread = New Thread(AddressOf DirectoryWatcherThreadProc)
        ' The thread starts only after the initial scan, so files already present are handled
        ' before new ones are reported.
        Me.directoryWatcherThread.Start()
    End Sub

    ' Thread procedure called to watch file system operations
    Public Sub DirectoryWatcherThreadProc()
        ' The Created handler runs on thread-pool threads, not on this thread. This thread only
        ' keeps the watcher alive until signalled.
        Dim fileWatcher As New FileSystemWatcher(My.Settings.GdtExchangeDirectory)

        AddHandler fileWatcher.Created, AddressOf Me.onCreated

        fileWatcher.EnableRaisingEvents = True

        ' Blocks until signalHandle is set.
        WaitHandle.WaitAny(New AutoResetEvent() {Me.signalHandle})

        fileWatcher.EnableRaisingEvents = False

    End Sub

    ' Evaluate all files in GDT exchange directory, oldest first. Checks
    ' if a file matches as an incoming GDT file and hands it then to the
    ' GDTFile.parseFromFile() function. Depending on whether the incoming 
    ' file contains a request for a new online appointment, starts a 
    ' corresponding web session. Finally, moves the incoming file to the
    ' configured archive directory, or deletes it, depending on the archive
    ' directory configuration.
    Private Sub evaluateFileInGdtExchangeDirectory()
        Dim startInfo As ProcessStartInfo
        Dim currentGdtFile As GDTFile
        Dim exchangeDirectoryInfo As New DirectoryInfo(My.Settings.GdtExchangeDirectory)
        Dim fileSystemInfos() As FileSystemInfo = exchangeDirectoryInfo.GetFileSystemInfos()
        ' Oldest files first, so requests open in the order they were written. Subdirectories are
        ' listed as well and are tested against the pattern like files.
        Dim sortedFileSystemInfos As IOrderedEnumerable(Of FileSystemInfo) = fileSystemInfos.OrderBy(Function(f) f.CreationTime)
        Dim item As FileSystemInfo
        Dim backupFilenameTemplate As String
        Dim backupFileName As String
        Dim backupFileNameSuffix As Integer
        Dim terminUrl As String
        Dim nachname As String

        ' Every call rescans the whole directory. A matching file that could not be parsed stays
        ' in place and is tried again on the next scan.
        For Each item In sortedFileSystemInfos

            ' Try to parse file as a GDT file (may return nothing in case
            ' the file does not match the incoming GDT file names)
            currentGdtFile = Me.evaluateGdtFile(item)

            ' Check if it was possible to parse file as a GDT file
            If Not currentGdtFile Is Nothing Then

                ' Only requests open the browser, but every parsed file is archived or deleted
                ' below.
                If currentGdtFile.enthaeltTerminanfrage Then

                    terminUrl = "https://www.booking.example/" + My.Settings.Systemname + "/intern/termin_new.aspx?GDT_NeuTerminManuell=1"

                    ' Wenn Nachname einen Namensbestandteil enthält, wird dieser zum Nachnamen dazu
                    ' addiert, damit er erhalten bleibt
                    nachname = currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Namenzusatz)
                    ' The name prefix is joined to the last name with a space, e.g. "von" and
                    ' "Berg" become "von Berg".
                    If Not String.IsNullOrEmpty(nachname) Then
                        nachname += " "
                    End If

                    ' A field the file does not supply ends up as an empty parameter. GDTFileV1
                    ' never supplies Telefon or EMail.
                    terminUrl += "&GDT_Anrede=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Anrede)) _
                            + "&GDT_Vorname=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Vorname)) _
                            + "&GDT_Nachname=" + HttpUtility.UrlEncode(nachname + currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Nachname)) _
                            + "&GDT_Geburtsdatum=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Geburtsdatum)) _
                            + "&GDT_Strasse=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Strasse)) _
                            + "&GDT_PLZ=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.PLZ)) _
                            + "&GDT_Ort=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Ort)) _
                            + "&GDT_Telefon=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.Telefon)) _
                            + "&GDT_EMail=" + HttpUtility.UrlEncode(currentGdtFile.getFieldValue(GDTFile.GdtFieldType.EMail))

                    ' Start browser with the appointment URL
                    Dim startBrowserProcess = New Process
                    startInfo = startBrowserProcess.StartInfo
                    ' With the shell "open" verb and a URL as FileName, the default browser opens
                    ' the page.
                    startInfo.Verb = "open"
                    startInfo.FileName = terminUrl
                    ' Mono cannot open a URL through the shell: on Unix xdg-open gets it as argument.
                    If Environment.OSVersion.Platform = PlatformID.Unix Then
                        startInfo.FileName = "xdg-open"
                        startInfo.Arguments = terminUrl
                    End If
                    startBrowserProcess.Start()
                    startBrowserProcess.Dispose()

                End If

                ' We can move processed file to archive directory only 
                ' when we could parse it successfully.

                If Not String.IsNullOrEmpty(My.Settings.GdtArchiveDirectory) Then
                    Try
                        ' The archive name is the original name plus "_yyyy-MM-dd-HH-mm-ss". On a
                        ' clash "_2", "_3" and so on are inserted before the extension.
                        backupFilenameTemplate = My.Settings.GdtArchiveDirectory + "\" + Path.GetFileNameWithoutExtension(item.Name) + "_" + Now.ToString("yyyy-MM-dd-HH-mm-ss")
                        backupFileName = backupFilenameTemplate + item.Extension
                        backupFileNameSuffix = 2
                        ' File.Move throws if the target exists, so a free name is searched first.
                        While File.Exists(backupFileName)
                            backupFileName = backupFilenameTemplate + "_" + backupFileNameSuffix.ToString() + item.Extension
                            backupFileNameSuffix += 1
                        End While
                        appendToOutput("Datei """ + item.Name + " wurde erfolgreich bearbeitet und wird nach """ + backupFileName + """ verschoben." + vbCrLf)
                        File.Move(item.FullName, backupFileName)
                    Catch e As UnauthorizedAccessException
                        ' We cannot write to archive directory, at least delete the original file
                        Dim str As String = "Keine Schreibberechtigung auf Archiv-Verzeichnis """ + My.Settings.GdtArchiveDirectory + """, Datei """ + item.Name + """ wird gelöscht."
                        ' MsgBox blocks this thread until it is closed, holding back the remaining
                        ' files of this scan.
                        MsgBox(str)
                        appendToOutput(str + vbCrLf)
                        ' Removing the file keeps the next scan from opening the booking page a
                        ' second time.
                        File.Delete(item.FullName)
                    Catch e As IOException
                        ' The archive directory is gone or the file is held open elsewhere: the file
                        ' stays, and a later scan takes it again.
                        appendToOutput("Datei """ + item.Name + """ kann nicht verschoben werden: " + e.Message + vbCrLf)
                    End Try
                Else
                    appendToOutput("Datei """ + item.Name + " wurde erfolgreich bearbeitet und wird gelöscht." + vbCrLf)
                    ' Without an archive directory a parsed file is always deleted, for the same
                    ' reason.
                    Try
                        File.Delete(item.FullName)
                    Catch e As IOException
                        appendToOutput("Datei """ + item.Name + """ kann nicht gelöscht werden: " + e.Message + vbCrLf)
                    End Try
                End If

            End If

        Next

    End Sub

    ' Check if the given filename matches an incoming GDT file.
    ' If yes, try to parse this as a GDT file. If successful, a 
    ' GDTFile object is returned.
    ' In case a file is detected as an incoming GDT file but parsing
    ' fails, we output the reason. Nothing is returned in all cases
    ' where no GDTFile object could be created.
    Private Function evaluateGdtFile(ByRef filename As FileSystemInfo) As GDTFile
        ' Match filename against incoming pattern
        If Me.incomingPattern.Match(filename.FullName).Success Then

            ' It's an incoming file. Try to parse it and
            ' return reference on GDTFile object.
            Dim parsedGdtFile As GDTFile = Nothing

            ' Only GDTUserException is logged here; any other exception reaches the caller.
            Try
                parsedGdtFile = GDTFile.parseFromFile(filename)
            Catch e As GDTUserException
                appendToOutput(e.Message + vbCrLf)
            End Try

            ' Nothing here also means the file stayed locked for the whole wait in parseFromFile.
            Return parsedGdtFile

        End If

        ' File was not detected as a GDT file, return nothing
        Return Nothing

    End Function

    ' Called when watched directory receives new file
    Private Sub onCreated(ByVal source As Object, ByVal e As FileSystemEventArgs)
        ' Rescans everything rather than only e.FullPath, so earlier leftover files are retried
        ' too.
        Me.evaluateFileInGdtExchangeDirectory()
    End Sub

End Class
