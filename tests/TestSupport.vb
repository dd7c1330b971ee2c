''' <summary>
''' Helpers shared by the tests: the program's settings, its main window and a message pump.
''' </summary>
Module TestSupport

    Public ReadOnly Property Settings As Global.CaltaRio.My.MySettings
        Get
            Return Global.CaltaRio.My.MySettings.Default
        End Get
    End Property

    ''' <summary>
    ''' Every setting back at its default, as on a new installation. (Settings.Reset would reload what
    ''' an earlier test's Save wrote.)
    ''' </summary>
    Public Sub ResetSettings()
        For Each setting As Configuration.SettingsProperty In Settings.Properties
            Dim text = CStr(setting.DefaultValue)
            Settings(setting.Name) = If(String.IsNullOrEmpty(text) AndAlso setting.PropertyType IsNot GetType(String),
                                        Activator.CreateInstance(setting.PropertyType),
                                        ComponentModel.TypeDescriptor.GetConverter(setting.PropertyType).ConvertFromInvariantString(text))
        Next
    End Sub

    ''' <summary>
    ''' Runs a test with the main window as My.Forms makes it (under Mono its Shown handler runs inside
    ''' the constructor), then closes it as Datei → Beenden does, which stops both sides.
    ''' </summary>
    Public Sub WithMainWindow(test As Action(Of Global.CaltaRio.AgentMainWindow))
        Dim window As New Global.CaltaRio.AgentMainWindow()
        Try
            test(window)
        Finally
            If Not window.IsDisposed Then window.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs an action that opens a modal window (a dialog or a message box) and hands that window to
    ''' handle once it is shown; handle has to close it.
    ''' </summary>
    Public Sub WithModal(open As Action, handle As Action(Of Form))
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   Dim modal = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Modal)
                                   If modal IsNot Nothing Then
                                       timer.Stop()
                                       handle(modal)
                                   End If
                               End Sub
        timer.Start()
        open()
        timer.Dispose()
    End Sub

    ''' <summary>
    ''' Pumps this thread's messages, through which the program's threads report, until the condition holds.
    ''' </summary>
    Public Function WaitUntil(condition As Func(Of Boolean), Optional seconds As Integer = 20) As Boolean
        Dim deadline = Now.AddSeconds(seconds)
        While Not condition()
            If Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    ''' <summary>
    ''' Calls a control's protected On... method, as a user's key press or click raises it.
    ''' </summary>
    Public Sub Raise(target As Object, onMethod As String, args As EventArgs)
        target.GetType().GetMethod(onMethod, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(target, {args})
    End Sub

    Public Function NewTempDirectory() As String
        Dim dir = Path.Combine(Path.GetTempPath(), "caltario-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ''' <summary>
    ''' A path below the repository's top folder, from the test assembly in tests/bin/Debug/net48.
    ''' </summary>
    Public Function RepositoryPath(relative As String) As String
        Return Path.GetFullPath(Path.Combine(Path.GetDirectoryName(GetType(TestSupport).Assembly.Location), "..", "..", "..", "..", relative))
    End Function

    ''' <summary>
    ''' A GDT file's bytes: each field ("3101Müller") as one line with its length in front and CR LF behind.
    ''' </summary>
    Public Function GdtBytes(encoding As Text.Encoding, ParamArray fields As String()) As Byte()
        Dim text As New Text.StringBuilder()
        For Each field In fields
            text.Append((field.Length + 5).ToString("000") & field & vbCrLf)
        Next
        Return encoding.GetBytes(text.ToString())
    End Function

    Public ReadOnly Property Cp437 As Text.Encoding = Text.Encoding.GetEncoding(437)

End Module
