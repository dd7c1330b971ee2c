' Edits the program's user settings in a form. When the window is shown, each control is filled
' from My.Settings, and the save button writes back only the values that differ. If any value
' changed, the save button notifies the owning AgentMainWindow and then persists the settings with
' My.Settings.Save. A few checkboxes write their setting as soon as they are clicked, so those
' values skip the save path and stay set even if the window is later closed with cancel. The
' shared verify functions check the stored settings, not the controls, and return a German error
' text, or Nothing when everything passes.
Imports System.IO

Public Class ConfigurationWindow

    ''' <summary>
    ''' Owning main window, kept only so that a save with changes can call its
    ''' configurationHasChanged.
    ''' </summary>
    Private mainWindow As AgentMainWindow

    ''' <summary>
    ''' Builds the designer controls first, then stores the main window. Settings are loaded later
    ''' in the Shown handler, not here.
    ''' </summary>
    Public Sub New(ByRef mainWindow As AgentMainWindow)
        MyBase.New()
        InitializeComponent()
        Me.mainWindow = mainWindow
    End Sub

    ' Window Settings uebertragen
    Private Sub ConfigurationWindow_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        ' Fills every control from the current in-memory settings each time the window is shown,
        ' so unsaved edits from an earlier showing are discarded.
        GDTDirectoryText.Text = My.Settings.GdtExchangeDirectory
        GDTArchiveDirectoryText.Text = My.Settings.GdtArchiveDirectory
        TlAgentGdtId.Text = My.Settings.AgentId
        PvsAgentId.Text = My.Settings.ZielPvsId
        ' The number is shown as text. An unset value of 0 appears as "0", which the save check
        ' later compares as text against the stored number.
        LetzteTerminNrBox.Text = CStr(My.Settings.LetzteTerminNr)
        If Not String.IsNullOrEmpty(My.Settings.Systemname) Then
            SystemnameBox.Text = My.Settings.Systemname
        End If
        ' The password box is filled only when a non-empty password is stored. Otherwise it keeps
        ' its designer text.
        LoginnameBox.Text = My.Settings.Loginname
        If Not IsNothing(My.Settings.Password) AndAlso My.Settings.Password.Length > 0 Then
            PasswortBox.Text = My.Settings.Password
        End If
        EnableUploadBox.Checked = My.Settings.UploadEnabled
        EnableDownloadBox.Checked = My.Settings.DownloadEnabled

        'Combo-Box mit GDT-Zeichensatz fuellen
        Dim index As Integer
        Dim charset As Integer
        ' Each enum value is looked up in GdtCharsetNames, so the list holds one display name per
        ' GdtCharset member, in the enum's order.
        For Each charset In [Enum].GetValues(GetType(Globals.GdtCharset))
            GdtZeichensatzBox.Items.Add(Globals.GdtCharsetNames(charset))
        Next
        ' The stored charset is a display name, so it is matched by string against the list items.
        ' No match gives -1.
        index = GdtZeichensatzBox.Items.IndexOf(My.Settings.GdtCharset)
        If index <> -1 Then
            GdtZeichensatzBox.SelectedItem = GdtZeichensatzBox.Items(index)
        Else
            ' An unknown stored name is replaced by the default charset's name. This changes only
            ' the in-memory setting, and it is not saved unless the user presses save with some
            ' other change. The index lookup below assumes that DefaultGdtCharset is one of the
            ' enum's values, so its name is in the list.
            My.Settings.GdtCharset = Globals.GdtCharsetNames(Globals.DefaultGdtCharset)
            index = GdtZeichensatzBox.Items.IndexOf(My.Settings.GdtCharset)
            GdtZeichensatzBox.SelectedItem = GdtZeichensatzBox.Items(index)
        End If
        IgnoreFileCharsetBox.Checked = My.Settings.IgnoreFileCharset
        ExplicitRequestNotRequiredBox.Checked = My.Settings.ExplicitRequestNotRequired

        GDTLogDirectoryText.Text = My.Settings.GdtLogDirectory
        LoggingEnabledCheckbox.Checked = My.Settings.GdtLoggingEnabled
        ' With logging already on, the log path is locked, matching the state that the logging
        ' checkbox handler produces.
        If LoggingEnabledCheckbox.Checked Then
            GDTLogDirectoryText.Enabled = False
            GDTLogDirectorySelectButton.Enabled = False
        End If

        IsynetServerName.Text = My.Settings.IsynetServerName
        IsynetInstanceName.Text = My.Settings.IsynetInstanceName
        IsynetUsername.Text = My.Settings.IsynetUsername
        IsynetPassword.Text = My.Settings.IsynetPassword

        SyncNeustartCheckbox.Checked = My.Settings.SyncNeustartEnabled
        ' A DateTime setting that was never set equals Nothing, which is DateTime.MinValue, so the
        ' picker shows the current time instead of the year 0001.
        SyncNeustartDateTime.Value = CDate(IIf(My.Settings.SyncNeustartDateTime = Nothing, Now(), My.Settings.SyncNeustartDateTime))
        ' The picker can be edited only while the restart option is on. The restart checkbox
        ' handler keeps this in step.
        SyncNeustartDateTime.Enabled = My.Settings.SyncNeustartEnabled

        CatchAllPatientennummer.Text = CStr(My.Settings.CatchAllPatientennummer)

    End Sub


    ' Windows Handler zur Auswahl eines Ordners fuer das GDT-Austauschverzeichnis
    Protected Sub GDTDirectorySelectButton_Click(sender As Object, e As EventArgs) Handles GDTDirectorySelectButton.Click
        Dim folderBrowser As New FolderBrowserDialog()
        If folderBrowser.ShowDialog() = DialogResult.OK Then
            ' The text box changes only when the dialog ends with OK. Nothing is stored until the
            ' save button is pressed.
            GDTDirectoryText.Text = folderBrowser.SelectedPath()
        End If
        folderBrowser.Dispose()
    End Sub

    ' Windows Handler zur Auswahl eines Ordners fuer das GDT-Archivverzeichnis
    Protected Sub GDTArchiveDirectorySelectButton_Click(sender As Object, e As EventArgs) Handles GDTArchiveDirectorySelectButton.Click
        Dim folderBrowser As New FolderBrowserDialog()
        If folderBrowser.ShowDialog() = DialogResult.OK Then
            ' Same pattern as the exchange directory: the path is taken only on OK and saved only
            ' by the save button.
            GDTArchiveDirectoryText.Text = folderBrowser.SelectedPath()
        End If
        folderBrowser.Dispose()
    End Sub

    Protected Sub GDTDirectoryText_TextChanged(sender As Object, e As EventArgs) Handles GDTDirectoryText.TextChanged

    End Sub

    Protected Sub SpeichernButton_Click(sender As Object, e As EventArgs) Handles SpeichernButton.Click
        ' Set by any field whose control value differs from its setting. It decides whether the
        ' main window is notified and whether the settings are written to disk.
        Dim changed As Boolean = False
        ' Pasted text or too many digits: nothing is stored, and the window stays open.
        Dim catchAllNummer As Integer
        ' Runs before any setting is touched, so a bad number leaves every setting as it was. An
        ' empty box passes this check and is later stored as 0.
        If Not String.IsNullOrEmpty(CatchAllPatientennummer.Text) AndAlso Not Integer.TryParse(CatchAllPatientennummer.Text, catchAllNummer) Then
            MsgBox("Catch-All Patientennummer """ & CatchAllPatientennummer.Text & """ ist keine gültige Zahl.")
            Return
        End If
        If GDTDirectoryText.Text.CompareTo(My.Settings.GdtExchangeDirectory) <> 0 Then
            My.Settings.GdtExchangeDirectory = GDTDirectoryText.Text
            changed = True
        End If
        If GDTArchiveDirectoryText.Text.CompareTo(My.Settings.GdtArchiveDirectory) <> 0 Then
            My.Settings.GdtArchiveDirectory = GDTArchiveDirectoryText.Text
            changed = True
        End If
        If TlAgentGdtId.Text.CompareTo(My.Settings.AgentId) <> 0 Then
            My.Settings.AgentId = TlAgentGdtId.Text
            changed = True
        End If
        If PvsAgentId.Text.CompareTo(My.Settings.ZielPvsId) <> 0 Then
            My.Settings.ZielPvsId = PvsAgentId.Text
            changed = True
        End If
        ' An empty box never clears a stored system name. The old value is kept and no change is
        ' flagged.
        If Not String.IsNullOrEmpty(SystemnameBox.Text) AndAlso Not SystemnameBox.Text.Equals(My.Settings.Systemname) Then
            My.Settings.Systemname = SystemnameBox.Text
            changed = True
        End If
        If LoginnameBox.Text.CompareTo(My.Settings.Loginname) <> 0 Then
            My.Settings.Loginname = LoginnameBox.Text
            changed = True
        End If
        If PasswortBox.Text.CompareTo(My.Settings.Password) <> 0 Then
            My.Settings.Password = PasswortBox.Text
            changed = True
        End If
        ' SelectedItem is always set by the Shown handler, so its text is the chosen charset's
        ' display name.
        If GdtZeichensatzBox.SelectedItem.ToString().CompareTo(My.Settings.GdtCharset) <> 0 Then
            My.Settings.GdtCharset = GdtZeichensatzBox.SelectedItem.ToString()
            changed = True
        End If
        If Not GDTLogDirectoryText.Text.Equals(My.Settings.GdtLogDirectory) Then
            My.Settings.GdtLogDirectory = GDTLogDirectoryText.Text
            changed = True
        End If
        If LoggingEnabledCheckbox.Checked <> My.Settings.GdtLoggingEnabled Then
            My.Settings.GdtLoggingEnabled = LoggingEnabledCheckbox.Checked
            changed = True
        End If
        If IsynetServerName.Text.CompareTo(My.Settings.IsynetServerName) <> 0 Then
            My.Settings.IsynetServerName = IsynetServerName.Text
            changed = True
        End If
        If IsynetInstanceName.Text.CompareTo(My.Settings.IsynetInstanceName) <> 0 Then
            My.Settings.IsynetInstanceName = IsynetInstanceName.Text
            changed = True
        End If
        If IsynetUsername.Text.CompareTo(My.Settings.IsynetUsername) <> 0 Then
            My.Settings.IsynetUsername = IsynetUsername.Text
            changed = True
        End If
        If IsynetPassword.Text.CompareTo(My.Settings.IsynetPassword) <> 0 Then
            My.Settings.IsynetPassword = IsynetPassword.Text
            changed = True
        End If
        ' The restart checkbox already writes this setting in its click handler, so by now the two
        ' usually match, and this line flags a change only if that handler did not run.
        If SyncNeustartCheckbox.Checked <> My.Settings.SyncNeustartEnabled Then
            My.Settings.SyncNeustartEnabled = SyncNeustartCheckbox.Checked
            changed = True
        End If
        ' Because the picker was set to the current time when the stored value was unset, saving
        ' then stores that time and counts it as a change.
        If DateTime.Compare(SyncNeustartDateTime.Value, My.Settings.SyncNeustartDateTime) <> 0 Then
            My.Settings.SyncNeustartDateTime = SyncNeustartDateTime.Value
            changed = True
        End If
        ' The box text is compared with the stored number's text. For example, "007" against a
        ' stored 7 differs, so 7 is stored again and a change is flagged. An empty box against a
        ' stored 0 also differs and stores 0.
        If CatchAllPatientennummer.Text.CompareTo(My.Settings.CatchAllPatientennummer.ToString()) <> 0 Then
            If String.IsNullOrEmpty(CatchAllPatientennummer.Text) Then
                My.Settings.CatchAllPatientennummer = 0
            Else
                My.Settings.CatchAllPatientennummer = catchAllNummer
            End If
            changed = True
        End If
        If IgnoreFileCharsetBox.Checked <> My.Settings.IgnoreFileCharset Then
            My.Settings.IgnoreFileCharset = IgnoreFileCharsetBox.Checked
            changed = True
        End If
        If ExplicitRequestNotRequiredBox.Checked <> My.Settings.ExplicitRequestNotRequired Then
            My.Settings.ExplicitRequestNotRequired = ExplicitRequestNotRequiredBox.Checked
            changed = True
        End If
        ' The main window is notified while the new values are already in memory but before Save
        ' writes them to disk.
        If changed Then
            mainWindow.configurationHasChanged()
            My.Settings.Save()
        End If
        ' The window closes after any successful save, whether or not anything changed.
        Close()
    End Sub

    ''' <summary>
    ''' Filters only typed keys. Pasted text gets past this filter, which is why the save button
    ''' parses the text again.
    ''' </summary>
    Protected Sub CatchAllPatientennummer_KeyPress(sender As Object, e As KeyPressEventArgs) Handles CatchAllPatientennummer.KeyPress
        ' Only digits and backspace are accepted from typing. All other keys are swallowed.
        e.Handled = Not (Char.IsDigit(e.KeyChar) Or e.KeyChar = ControlChars.Back)
    End Sub

    Protected Sub AbbrechenButton_Click(sender As Object, e As EventArgs) Handles AbbrechenButton.Click
        ' Closes without writing the edited controls back. Settings already written by checkbox
        ' click handlers keep their new values.
        Close()
    End Sub

    ''' <summary>
    ''' Checks the stored settings in a fixed order and returns the first failure's message, or
    ''' Nothing. The exchange directory must be set and must exist. The archive directory is
    ''' optional, but if it is set it must exist.
    ''' </summary>
    Private Shared Function verifyCommonParameters() As String
        Dim errorMessage As String
        If My.Settings.GdtExchangeDirectory Is Nothing Then
            errorMessage = "GDT-Austauschdirectory ist nicht gesetzt."
        ElseIf My.Settings.GdtExchangeDirectory.CompareTo("") = 0 Then
            errorMessage = "GDT-Austauschdirectory ist nicht gesetzt."
        ElseIf Not Directory.Exists(My.Settings.GdtExchangeDirectory) Then
            errorMessage = "GDT-Austauschverzeichnis """ & My.Settings.GdtExchangeDirectory & """ existiert nicht."
        ElseIf Not String.IsNullOrEmpty(My.Settings.GdtArchiveDirectory) AndAlso Not Directory.Exists(My.Settings.GdtArchiveDirectory) Then
            errorMessage = "GDT-Archivverzeichnis """ & My.Settings.GdtArchiveDirectory & """ existiert nicht."
        Else
            errorMessage = Nothing
        End If
        Return errorMessage
    End Function

    ''' <summary>
    ''' Uploads need only the common directory checks.
    ''' </summary>
    Public Shared Function verifyUploadParameters() As String
        Return verifyCommonParameters()
    End Function

    ''' <summary>
    ''' Runs the common checks first and returns their error unchanged. It then requires a system
    ''' name, a login name and a password, each non-empty. The system name's message calls it the
    ''' Mandantnummer.
    ''' </summary>
    Public Shared Function verifyDownloadParameters() As String
        Dim errorMessage As String
        Dim commonError As String = verifyCommonParameters()
        If commonError IsNot Nothing Then
            errorMessage = commonError
        ElseIf String.IsNullOrEmpty(My.Settings.Systemname) Then
            errorMessage = "Mandantnummer muss gesetzt sein."
        ElseIf String.IsNullOrEmpty(My.Settings.Loginname) Then
            errorMessage = "Loginname muss gesetzt sein."
        ElseIf String.IsNullOrEmpty(My.Settings.Password) Then
            errorMessage = "Passwort muss gesetzt sein."
        Else
            errorMessage = Nothing
        End If
        Return errorMessage
    End Function

    Protected Sub EnableUploadBox_Click(sender As Object, e As EventArgs) Handles EnableUploadBox.Click
        ' Written to the settings at once, without the save button's change flag, so the main
        ' window is not notified by this click alone.
        My.Settings.UploadEnabled = EnableUploadBox.Checked
    End Sub

    Protected Sub EnableDownloadBox_Click(sender As Object, e As EventArgs) Handles EnableDownloadBox.Click
        ' Same immediate write as the upload box. Cancel does not undo it.
        My.Settings.DownloadEnabled = EnableDownloadBox.Checked
    End Sub

    Protected Sub SyncNeustartCheckbox_Click(sender As Object, e As EventArgs) Handles SyncNeustartCheckbox.Click
        ' Unlocks or locks the date picker and stores the option at once, ahead of the save
        ' button.
        SyncNeustartDateTime.Enabled = SyncNeustartCheckbox.Checked
        My.Settings.SyncNeustartEnabled = SyncNeustartCheckbox.Checked
    End Sub

    ''' <summary>
    ''' Turning logging on fixes the log directory. An empty path becomes GDT-Lorbevik-Logs under the
    ''' user profile, which is created if missing. Setting Checked in code does not raise Click, so
    ''' unchecking after a failed create does not re-enter this handler.
    ''' </summary>
    Protected Sub EnableLoggingBox_Click(sender As Object, e As EventArgs) Handles LoggingEnabledCheckbox.Click
        If LoggingEnabledCheckbox.Checked Then
            Dim logDirectory As String = GDTLogDirectoryText.Text
            If logDirectory Is Nothing OrElse logDirectory.Equals("") Then
                logDirectory = Environment.ExpandEnvironmentVariables("%USERPROFILE%") & "\" & Globals.defaultLogDirectoryName
            End If
            ' Runs for a typed path as well as the default one, so any missing log directory is
            ' created when logging is switched on.
            If Not Directory.Exists(logDirectory) Then
                Try
                    Directory.CreateDirectory(logDirectory)
                Catch ex As Exception
                    MsgBox("Default Protokollverzeichnis """ & logDirectory & """ kann nicht angelegt werden. Bitte Protokollverzeichnis manuell angeben.", MsgBoxStyle.OkOnly)
                    ' The log path stays editable after a failed create, because the locking lines
                    ' below are skipped by the return.
                    LoggingEnabledCheckbox.Checked = False
                    Return
                End Try
                MsgBox("Das Default-Protokollverzeichnis """ & logDirectory & """ wurde automatisch erzeugt.", MsgBoxStyle.OkOnly)
            End If
            ' Writes the final path back into the box. Only the save button copies it and the
            ' checkbox state into the settings.
            GDTLogDirectoryText.Text = logDirectory
            GDTLogDirectoryText.Enabled = False
            GDTLogDirectorySelectButton.Enabled = False
        Else
            ' Turning logging off unlocks the path for editing but keeps its text.
            GDTLogDirectoryText.Enabled = True
            GDTLogDirectorySelectButton.Enabled = True
        End If
    End Sub

    Protected Sub GDTLogDirectorySelectButton_Click(sender As Object, e As EventArgs) Handles GDTLogDirectorySelectButton.Click
        Dim folderBrowser As New FolderBrowserDialog()
        If folderBrowser.ShowDialog() = DialogResult.OK Then
            ' This button is disabled while logging is on, so a new path can be picked only with
            ' logging off.
            GDTLogDirectoryText.Text = folderBrowser.SelectedPath()
        End If
        folderBrowser.Dispose()
    End Sub

    Private Sub Label1_Click(sender As Object, e As EventArgs) Handles Label1.Click

    End Sub

    Private Sub Label2_Click(sender As Object, e As EventArgs) Handles TlAgentGdtIdLabel.Click

    End Sub

    Private Sub Label2_Click_1(sender As Object, e As EventArgs) Handles Label2.Click

    End Sub

    Private Sub Label3_Click(sender As Object, e As EventArgs) Handles MandantennummerLabel.Click

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles SpeichernButton.Click

    End Sub

    Private Sub ConfigurationWindow_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub LoginnameLabel_Click(sender As Object, e As EventArgs) Handles LoginnameLabel.Click

    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles AbbrechenButton.Click

    End Sub

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles GdtZeichensatzBox.SelectedIndexChanged

    End Sub

    Private Sub Label3_Click_1(sender As Object, e As EventArgs) Handles Label3.Click

    End Sub

    Private Sub Label4_Click(sender As Object, e As EventArgs)

    End Sub

    Private Sub GroupBox1_Enter(sender As Object, e As EventArgs) Handles GroupBox1.Enter

    End Sub

    Private Sub GroupBox2_Enter(sender As Object, e As EventArgs) Handles GroupBox2.Enter

    End Sub

    Private Sub GroupBox3_Enter(sender As Object, e As EventArgs) Handles GroupBox3.Enter

    End Sub

    Private Sub Label6_Click(sender As Object, e As EventArgs) Handles Label6.Click

    End Sub

    Private Sub GroupBox4_Enter(sender As Object, e As EventArgs) Handles GroupBox4.Enter

    End Sub

    Private Sub Label7_Click(sender As Object, e As EventArgs) Handles Label7.Click

    End Sub

    Private Sub TextBox3_TextChanged(sender As Object, e As EventArgs) Handles IsynetUsername.TextChanged

    End Sub

    Private Sub Label8_Click(sender As Object, e As EventArgs) Handles Label8.Click

    End Sub

    Private Sub Label11_Click(sender As Object, e As EventArgs) Handles Label11.Click

    End Sub

    Private Sub Label12_Click(sender As Object, e As EventArgs) Handles Label12.Click

    End Sub
End Class
