<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ConfigurationWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GDTDirectorySelectButton = New System.Windows.Forms.Button()
        Me.GDTDirectoryText = New System.Windows.Forms.TextBox()
        Me.TlAgentGdtId = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TlAgentGdtIdLabel = New System.Windows.Forms.Label()
        Me.PvsAgentId = New System.Windows.Forms.TextBox()
        Me.PvsAgentIdLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LetzteTerminNrBox = New System.Windows.Forms.TextBox()
        Me.MandantennummerLabel = New System.Windows.Forms.Label()
        Me.LoginnameLabel = New System.Windows.Forms.Label()
        Me.PasswortLabel = New System.Windows.Forms.Label()
        Me.SystemnameBox = New System.Windows.Forms.TextBox()
        Me.LoginnameBox = New System.Windows.Forms.TextBox()
        Me.PasswortBox = New System.Windows.Forms.TextBox()
        Me.SpeichernButton = New System.Windows.Forms.Button()
        Me.AbbrechenButton = New System.Windows.Forms.Button()
        Me.GdtZeichensatzBox = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.EnableDownloadBox = New System.Windows.Forms.CheckBox()
        Me.EnableUploadBox = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.ExplicitRequestNotRequiredBox = New System.Windows.Forms.CheckBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.IgnoreFileCharsetBox = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.GDTArchiveDirectorySelectButton = New System.Windows.Forms.Button()
        Me.GDTArchiveDirectoryText = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SyncNeustartCheckbox = New System.Windows.Forms.CheckBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.SyncNeustartDateTime = New System.Windows.Forms.DateTimePicker()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LoggingEnabledCheckbox = New System.Windows.Forms.CheckBox()
        Me.GDTLogDirectorySelectButton = New System.Windows.Forms.Button()
        Me.GDTLogDirectoryText = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CatchAllPatientennummer = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.IsynetPassword = New System.Windows.Forms.TextBox()
        Me.IsynetUsername = New System.Windows.Forms.TextBox()
        Me.IsynetInstanceName = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.IsynetServerName = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.SuspendLayout()
        '
        'GDTDirectorySelectButton
        '
        Me.GDTDirectorySelectButton.Location = New System.Drawing.Point(413, 26)
        Me.GDTDirectorySelectButton.Name = "GDTDirectorySelectButton"
        Me.GDTDirectorySelectButton.Size = New System.Drawing.Size(144, 23)
        Me.GDTDirectorySelectButton.TabIndex = 0
        Me.GDTDirectorySelectButton.Text = "Verzeichnis wählen"
        Me.GDTDirectorySelectButton.UseVisualStyleBackColor = True
        '
        'GDTDirectoryText
        '
        Me.GDTDirectoryText.Location = New System.Drawing.Point(185, 28)
        Me.GDTDirectoryText.Name = "GDTDirectoryText"
        Me.GDTDirectoryText.Size = New System.Drawing.Size(222, 20)
        Me.GDTDirectoryText.TabIndex = 1
        '
        'TlAgentGdtId
        '
        Me.TlAgentGdtId.Location = New System.Drawing.Point(185, 80)
        Me.TlAgentGdtId.Name = "TlAgentGdtId"
        Me.TlAgentGdtId.Size = New System.Drawing.Size(143, 20)
        Me.TlAgentGdtId.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(43, 31)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(136, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "GDT-Austauschverzeichnis"
        '
        'TlAgentGdtIdLabel
        '
        Me.TlAgentGdtIdLabel.AutoSize = True
        Me.TlAgentGdtIdLabel.Location = New System.Drawing.Point(88, 83)
        Me.TlAgentGdtIdLabel.Name = "TlAgentGdtIdLabel"
        Me.TlAgentGdtIdLabel.Size = New System.Drawing.Size(91, 13)
        Me.TlAgentGdtIdLabel.TabIndex = 4
        Me.TlAgentGdtIdLabel.Text = "TL Agent GDT ID"
        '
        'PvsAgentId
        '
        Me.PvsAgentId.Location = New System.Drawing.Point(185, 106)
        Me.PvsAgentId.Name = "PvsAgentId"
        Me.PvsAgentId.Size = New System.Drawing.Size(143, 20)
        Me.PvsAgentId.TabIndex = 5
        '
        'PvsAgentIdLabel
        '
        Me.PvsAgentIdLabel.AutoSize = True
        Me.PvsAgentIdLabel.Location = New System.Drawing.Point(111, 109)
        Me.PvsAgentIdLabel.Name = "PvsAgentIdLabel"
        Me.PvsAgentIdLabel.Size = New System.Drawing.Size(68, 13)
        Me.PvsAgentIdLabel.TabIndex = 6
        Me.PvsAgentIdLabel.Text = "PVS GDT ID"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(24, 22)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Letzte synchronisierte TerminNr"
        '
        'LetzteTerminNrBox
        '
        Me.LetzteTerminNrBox.Location = New System.Drawing.Point(185, 19)
        Me.LetzteTerminNrBox.Name = "LetzteTerminNrBox"
        Me.LetzteTerminNrBox.ReadOnly = True
        Me.LetzteTerminNrBox.Size = New System.Drawing.Size(143, 20)
        Me.LetzteTerminNrBox.TabIndex = 8
        '
        'MandantennummerLabel
        '
        Me.MandantennummerLabel.AutoSize = True
        Me.MandantennummerLabel.Location = New System.Drawing.Point(112, 135)
        Me.MandantennummerLabel.Name = "MandantennummerLabel"
        Me.MandantennummerLabel.Size = New System.Drawing.Size(67, 13)
        Me.MandantennummerLabel.TabIndex = 9
        Me.MandantennummerLabel.Text = "Systemname"
        '
        'LoginnameLabel
        '
        Me.LoginnameLabel.AutoSize = True
        Me.LoginnameLabel.Location = New System.Drawing.Point(120, 161)
        Me.LoginnameLabel.Name = "LoginnameLabel"
        Me.LoginnameLabel.Size = New System.Drawing.Size(59, 13)
        Me.LoginnameLabel.TabIndex = 10
        Me.LoginnameLabel.Text = "Loginname"
        '
        'PasswortLabel
        '
        Me.PasswortLabel.AutoSize = True
        Me.PasswortLabel.Location = New System.Drawing.Point(129, 187)
        Me.PasswortLabel.Name = "PasswortLabel"
        Me.PasswortLabel.Size = New System.Drawing.Size(50, 13)
        Me.PasswortLabel.TabIndex = 11
        Me.PasswortLabel.Text = "Passwort"
        '
        'SystemnameBox
        '
        Me.SystemnameBox.Location = New System.Drawing.Point(185, 132)
        Me.SystemnameBox.Name = "SystemnameBox"
        Me.SystemnameBox.Size = New System.Drawing.Size(223, 20)
        Me.SystemnameBox.TabIndex = 12
        '
        'LoginnameBox
        '
        Me.LoginnameBox.Location = New System.Drawing.Point(185, 158)
        Me.LoginnameBox.Name = "LoginnameBox"
        Me.LoginnameBox.Size = New System.Drawing.Size(143, 20)
        Me.LoginnameBox.TabIndex = 13
        '
        'PasswortBox
        '
        Me.PasswortBox.Location = New System.Drawing.Point(185, 184)
        Me.PasswortBox.Name = "PasswortBox"
        Me.PasswortBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswortBox.Size = New System.Drawing.Size(143, 20)
        Me.PasswortBox.TabIndex = 14
        '
        'SpeichernButton
        '
        Me.SpeichernButton.Location = New System.Drawing.Point(514, 708)
        Me.SpeichernButton.Name = "SpeichernButton"
        Me.SpeichernButton.Size = New System.Drawing.Size(75, 23)
        Me.SpeichernButton.TabIndex = 15
        Me.SpeichernButton.Text = "Speichern"
        Me.SpeichernButton.UseVisualStyleBackColor = True
        '
        'AbbrechenButton
        '
        Me.AbbrechenButton.Location = New System.Drawing.Point(433, 708)
        Me.AbbrechenButton.Name = "AbbrechenButton"
        Me.AbbrechenButton.Size = New System.Drawing.Size(75, 23)
        Me.AbbrechenButton.TabIndex = 16
        Me.AbbrechenButton.Text = "Abbrechen"
        Me.AbbrechenButton.UseVisualStyleBackColor = True
        '
        'GdtZeichensatzBox
        '
        Me.GdtZeichensatzBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.GdtZeichensatzBox.FormattingEnabled = True
        Me.GdtZeichensatzBox.Location = New System.Drawing.Point(185, 210)
        Me.GdtZeichensatzBox.Name = "GdtZeichensatzBox"
        Me.GdtZeichensatzBox.Size = New System.Drawing.Size(155, 21)
        Me.GdtZeichensatzBox.TabIndex = 17
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(51, 213)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(128, 13)
        Me.Label3.TabIndex = 18
        Me.Label3.Text = "GDT Default-Zeichensatz"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.EnableDownloadBox)
        Me.GroupBox1.Controls.Add(Me.EnableUploadBox)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(595, 70)
        Me.GroupBox1.TabIndex = 23
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Einstellungen für Programmstart"
        '
        'EnableDownloadBox
        '
        Me.EnableDownloadBox.AutoSize = True
        Me.EnableDownloadBox.Location = New System.Drawing.Point(186, 42)
        Me.EnableDownloadBox.Name = "EnableDownloadBox"
        Me.EnableDownloadBox.Size = New System.Drawing.Size(223, 17)
        Me.EnableDownloadBox.TabIndex = 1
        Me.EnableDownloadBox.Text = "Neue Termine von Lorbevik importieren"
        Me.EnableDownloadBox.UseVisualStyleBackColor = True
        '
        'EnableUploadBox
        '
        Me.EnableUploadBox.AutoSize = True
        Me.EnableUploadBox.Location = New System.Drawing.Point(186, 19)
        Me.EnableUploadBox.Name = "EnableUploadBox"
        Me.EnableUploadBox.Size = New System.Drawing.Size(234, 17)
        Me.EnableUploadBox.TabIndex = 0
        Me.EnableUploadBox.Text = "GDT-Terminanfragen an Lorbevik senden"
        Me.EnableUploadBox.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.ExplicitRequestNotRequiredBox)
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.IgnoreFileCharsetBox)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.GDTArchiveDirectorySelectButton)
        Me.GroupBox2.Controls.Add(Me.GDTArchiveDirectoryText)
        Me.GroupBox2.Controls.Add(Me.GDTDirectoryText)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.GDTDirectorySelectButton)
        Me.GroupBox2.Controls.Add(Me.GdtZeichensatzBox)
        Me.GroupBox2.Controls.Add(Me.TlAgentGdtId)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.TlAgentGdtIdLabel)
        Me.GroupBox2.Controls.Add(Me.PasswortBox)
        Me.GroupBox2.Controls.Add(Me.PvsAgentId)
        Me.GroupBox2.Controls.Add(Me.LoginnameBox)
        Me.GroupBox2.Controls.Add(Me.PvsAgentIdLabel)
        Me.GroupBox2.Controls.Add(Me.SystemnameBox)
        Me.GroupBox2.Controls.Add(Me.MandantennummerLabel)
        Me.GroupBox2.Controls.Add(Me.PasswortLabel)
        Me.GroupBox2.Controls.Add(Me.LoginnameLabel)
        Me.GroupBox2.Location = New System.Drawing.Point(13, 88)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(594, 289)
        Me.GroupBox2.TabIndex = 24
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Allgemeine Einstellungen"
        '
        'ExplicitRequestNotRequiredBox
        '
        Me.ExplicitRequestNotRequiredBox.AutoSize = True
        Me.ExplicitRequestNotRequiredBox.Location = New System.Drawing.Point(185, 261)
        Me.ExplicitRequestNotRequiredBox.Name = "ExplicitRequestNotRequiredBox"
        Me.ExplicitRequestNotRequiredBox.Size = New System.Drawing.Size(15, 14)
        Me.ExplicitRequestNotRequiredBox.TabIndex = 25
        Me.ExplicitRequestNotRequiredBox.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(25, 261)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(154, 13)
        Me.Label15.TabIndex = 24
        Me.Label15.Text = "Explizite Terminanfrage unnötig"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(25, 237)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(153, 13)
        Me.Label14.TabIndex = 23
        Me.Label14.Text = "Zeichensatz in Datei ignorieren"
        '
        'IgnoreFileCharsetBox
        '
        Me.IgnoreFileCharsetBox.AutoSize = True
        Me.IgnoreFileCharsetBox.Location = New System.Drawing.Point(184, 237)
        Me.IgnoreFileCharsetBox.Name = "IgnoreFileCharsetBox"
        Me.IgnoreFileCharsetBox.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.IgnoreFileCharsetBox.Size = New System.Drawing.Size(15, 14)
        Me.IgnoreFileCharsetBox.TabIndex = 22
        Me.IgnoreFileCharsetBox.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(63, 57)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(116, 13)
        Me.Label6.TabIndex = 21
        Me.Label6.Text = "GDT-Archivverzeichnis"
        '
        'GDTArchiveDirectorySelectButton
        '
        Me.GDTArchiveDirectorySelectButton.Location = New System.Drawing.Point(413, 52)
        Me.GDTArchiveDirectorySelectButton.Name = "GDTArchiveDirectorySelectButton"
        Me.GDTArchiveDirectorySelectButton.Size = New System.Drawing.Size(144, 23)
        Me.GDTArchiveDirectorySelectButton.TabIndex = 20
        Me.GDTArchiveDirectorySelectButton.Text = "Verzeichnis wählen"
        Me.GDTArchiveDirectorySelectButton.UseVisualStyleBackColor = True
        '
        'GDTArchiveDirectoryText
        '
        Me.GDTArchiveDirectoryText.Location = New System.Drawing.Point(185, 54)
        Me.GDTArchiveDirectoryText.Name = "GDTArchiveDirectoryText"
        Me.GDTArchiveDirectoryText.Size = New System.Drawing.Size(222, 20)
        Me.GDTArchiveDirectoryText.TabIndex = 19
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label12)
        Me.GroupBox3.Controls.Add(Me.SyncNeustartCheckbox)
        Me.GroupBox3.Controls.Add(Me.Label11)
        Me.GroupBox3.Controls.Add(Me.SyncNeustartDateTime)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.LoggingEnabledCheckbox)
        Me.GroupBox3.Controls.Add(Me.GDTLogDirectorySelectButton)
        Me.GroupBox3.Controls.Add(Me.GDTLogDirectoryText)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.LetzteTerminNrBox)
        Me.GroupBox3.Controls.Add(Me.Label2)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 383)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(594, 146)
        Me.GroupBox3.TabIndex = 25
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Erweitere Einstellungen und Informationen"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(41, 45)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(138, 13)
        Me.Label12.TabIndex = 25
        Me.Label12.Text = "Synchronisation neu starten"
        '
        'SyncNeustartCheckbox
        '
        Me.SyncNeustartCheckbox.AutoSize = True
        Me.SyncNeustartCheckbox.Location = New System.Drawing.Point(185, 45)
        Me.SyncNeustartCheckbox.Name = "SyncNeustartCheckbox"
        Me.SyncNeustartCheckbox.Size = New System.Drawing.Size(15, 14)
        Me.SyncNeustartCheckbox.TabIndex = 24
        Me.SyncNeustartCheckbox.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(41, 68)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(138, 13)
        Me.Label11.TabIndex = 23
        Me.Label11.Text = "Synchronsationsneustart ab"
        '
        'SyncNeustartDateTime
        '
        Me.SyncNeustartDateTime.CustomFormat = "d.MMMMyyyy, HH:mm:ss"
        Me.SyncNeustartDateTime.Enabled = False
        Me.SyncNeustartDateTime.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.SyncNeustartDateTime.Location = New System.Drawing.Point(185, 65)
        Me.SyncNeustartDateTime.Name = "SyncNeustartDateTime"
        Me.SyncNeustartDateTime.Size = New System.Drawing.Size(311, 20)
        Me.SyncNeustartDateTime.TabIndex = 22
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(82, 91)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(97, 13)
        Me.Label5.TabIndex = 21
        Me.Label5.Text = "Protokoll aktivieren"
        '
        'LoggingEnabledCheckbox
        '
        Me.LoggingEnabledCheckbox.AutoSize = True
        Me.LoggingEnabledCheckbox.Location = New System.Drawing.Point(185, 91)
        Me.LoggingEnabledCheckbox.Name = "LoggingEnabledCheckbox"
        Me.LoggingEnabledCheckbox.Size = New System.Drawing.Size(15, 14)
        Me.LoggingEnabledCheckbox.TabIndex = 20
        Me.LoggingEnabledCheckbox.UseVisualStyleBackColor = True
        '
        'GDTLogDirectorySelectButton
        '
        Me.GDTLogDirectorySelectButton.Location = New System.Drawing.Point(412, 109)
        Me.GDTLogDirectorySelectButton.Name = "GDTLogDirectorySelectButton"
        Me.GDTLogDirectorySelectButton.Size = New System.Drawing.Size(144, 23)
        Me.GDTLogDirectorySelectButton.TabIndex = 19
        Me.GDTLogDirectorySelectButton.Text = "Verzeichnis wählen"
        Me.GDTLogDirectorySelectButton.UseVisualStyleBackColor = True
        '
        'GDTLogDirectoryText
        '
        Me.GDTLogDirectoryText.Location = New System.Drawing.Point(184, 111)
        Me.GDTLogDirectoryText.Name = "GDTLogDirectoryText"
        Me.GDTLogDirectoryText.Size = New System.Drawing.Size(222, 20)
        Me.GDTLogDirectoryText.TabIndex = 19
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(77, 114)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(101, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Protokollverzeichnis"
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.CatchAllPatientennummer)
        Me.GroupBox4.Controls.Add(Me.Label10)
        Me.GroupBox4.Controls.Add(Me.Label9)
        Me.GroupBox4.Controls.Add(Me.IsynetPassword)
        Me.GroupBox4.Controls.Add(Me.IsynetUsername)
        Me.GroupBox4.Controls.Add(Me.IsynetInstanceName)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.IsynetServerName)
        Me.GroupBox4.Location = New System.Drawing.Point(11, 535)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(594, 163)
        Me.GroupBox4.TabIndex = 26
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Datenbankverbindung x.isynet"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(46, 130)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(134, 13)
        Me.Label13.TabIndex = 31
        Me.Label13.Text = "Catch-All Patientennummer"
        '
        'CatchAllPatientennummer
        '
        Me.CatchAllPatientennummer.Location = New System.Drawing.Point(186, 127)
        Me.CatchAllPatientennummer.Name = "CatchAllPatientennummer"
        Me.CatchAllPatientennummer.Size = New System.Drawing.Size(100, 20)
        Me.CatchAllPatientennummer.TabIndex = 30
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(129, 104)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(50, 13)
        Me.Label10.TabIndex = 29
        Me.Label10.Text = "Passwort"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(104, 78)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(75, 13)
        Me.Label9.TabIndex = 28
        Me.Label9.Text = "Benutzername"
        '
        'IsynetPassword
        '
        Me.IsynetPassword.Location = New System.Drawing.Point(185, 101)
        Me.IsynetPassword.Name = "IsynetPassword"
        Me.IsynetPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.IsynetPassword.Size = New System.Drawing.Size(143, 20)
        Me.IsynetPassword.TabIndex = 27
        '
        'IsynetUsername
        '
        Me.IsynetUsername.Location = New System.Drawing.Point(185, 75)
        Me.IsynetUsername.Name = "IsynetUsername"
        Me.IsynetUsername.Size = New System.Drawing.Size(143, 20)
        Me.IsynetUsername.TabIndex = 26
        '
        'IsynetInstanceName
        '
        Me.IsynetInstanceName.Location = New System.Drawing.Point(185, 49)
        Me.IsynetInstanceName.Name = "IsynetInstanceName"
        Me.IsynetInstanceName.Size = New System.Drawing.Size(143, 20)
        Me.IsynetInstanceName.TabIndex = 25
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(138, 52)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(41, 13)
        Me.Label8.TabIndex = 24
        Me.Label8.Text = "Instanz"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(115, 26)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 13)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Servername"
        '
        'IsynetServerName
        '
        Me.IsynetServerName.Location = New System.Drawing.Point(185, 23)
        Me.IsynetServerName.Name = "IsynetServerName"
        Me.IsynetServerName.Size = New System.Drawing.Size(143, 20)
        Me.IsynetServerName.TabIndex = 22
        '
        'ConfigurationWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(624, 755)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.AbbrechenButton)
        Me.Controls.Add(Me.SpeichernButton)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "ConfigurationWindow"
        Me.Text = "Konfiguration"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GDTDirectorySelectButton As System.Windows.Forms.Button
    Friend WithEvents GDTDirectoryText As System.Windows.Forms.TextBox
    Friend WithEvents TlAgentGdtId As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TlAgentGdtIdLabel As System.Windows.Forms.Label
    Friend WithEvents PvsAgentId As System.Windows.Forms.TextBox
    Friend WithEvents PvsAgentIdLabel As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LetzteTerminNrBox As System.Windows.Forms.TextBox
    Friend WithEvents MandantennummerLabel As System.Windows.Forms.Label
    Friend WithEvents LoginnameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswortLabel As System.Windows.Forms.Label
    Friend WithEvents SystemnameBox As System.Windows.Forms.TextBox
    Friend WithEvents LoginnameBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswortBox As System.Windows.Forms.TextBox
    Friend WithEvents SpeichernButton As System.Windows.Forms.Button
    Friend WithEvents AbbrechenButton As System.Windows.Forms.Button
    Friend WithEvents GdtZeichensatzBox As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents EnableDownloadBox As System.Windows.Forms.CheckBox
    Friend WithEvents EnableUploadBox As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GDTLogDirectorySelectButton As System.Windows.Forms.Button
    Friend WithEvents GDTLogDirectoryText As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LoggingEnabledCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents GDTArchiveDirectorySelectButton As System.Windows.Forms.Button
    Friend WithEvents GDTArchiveDirectoryText As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents IsynetServerName As System.Windows.Forms.TextBox
    Friend WithEvents IsynetUsername As System.Windows.Forms.TextBox
    Friend WithEvents IsynetInstanceName As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents IsynetPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents SyncNeustartDateTime As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents SyncNeustartCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents CatchAllPatientennummer As System.Windows.Forms.TextBox
    Friend WithEvents IgnoreFileCharsetBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents ExplicitRequestNotRequiredBox As System.Windows.Forms.CheckBox
End Class
