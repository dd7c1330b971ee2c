''' <summary>
''' The tray icon and its menu (trayer is the tray here), and hiding the window when it is minimized
''' (openbox lets it be minimized).
''' </summary>
Public Class TrayTests

    Public Sub New()
        ResetSettings()
    End Sub

    Private Shared Sub ClickTrayIcon(window As AgentMainWindow)
        ' Simulates a single left click on the tray icon through its protected OnMouseClick.
        Raise(window.NotifyIcon1, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
    End Sub

    Private Shared Function Minimize(window As AgentMainWindow) As Boolean
        window.WindowState = FormWindowState.Minimized
        ' Pumps messages for up to 10 seconds and returns false if the window is still visible
        ' after that.
        Return WaitUntil(Function() Not window.Visible, 10)
    End Function

    <Fact>
    Public Sub MinimizingHidesTheWindowAndTheTrayBringsItBack()
        WithMainWindow(Sub(window)
                           Assert.True(Minimize(window))
                           ClickTrayIcon(window)
                           Assert.True(WaitUntil(Function() window.Visible AndAlso window.WindowState = FormWindowState.Normal, 10))

                           Assert.True(Minimize(window))
                           Dim menu = window.NotifyIcon1.ContextMenuStrip.Items
                           ' The separator's text is empty, which is why Beenden is item 2 in the
                           ' next test.
                           Assert.Equal({"Lorbevik-GDT anzeigen", "", "Beenden"}, menu.Cast(Of ToolStripItem)().Select(Function(item) item.Text))
                           menu(0).PerformClick()
                           Assert.True(WaitUntil(Function() window.Visible, 10))
                       End Sub)
    End Sub

    <Fact>
    Public Sub TrayMenuBeendenStopsBothSidesAndCloses()
        Settings.GdtExchangeDirectory = NewTempDirectory()
        Settings.UploadEnabled = True
        WithMainWindow(Sub(window)
                           ' An exchange folder together with UploadEnabled makes the upload side
                           ' start with the window.
                           Assert.True(window.isUploadActive())
                           window.NotifyIcon1.ContextMenuStrip.Items(2).PerformClick()
                           Assert.False(window.isUploadActive())
                           Assert.True(window.IsDisposed)
                       End Sub)
    End Sub

    <Fact>
    Public Sub TrayIconSwitchesBetweenNormalAndErrorOnTheWindowsThread()
        ' Icons are compared by the colour of pixel (8, 8), not by instance.
        Dim colour = Function(icon As Drawing.Icon) icon.ToBitmap().GetPixel(8, 8)
        WithMainWindow(Sub(window)
                           ' The download thread switches the icon; until the window's thread takes the call, it stays.
                           Dim normal = window.NotifyIcon1.Icon
                           Dim downloadThread As New Threading.Thread(AddressOf window.trayIconError)
                           downloadThread.Start()
                           ' The thread blocks until the window's thread, here the test thread,
                           ' takes its call, so after 500 ms it is still alive and the icon is
                           ' unchanged.
                           Assert.False(downloadThread.Join(500))
                           Assert.Same(normal, window.NotifyIcon1.Icon)
                           ' WaitUntil pumps messages, which lets the queued call run and the
                           ' thread end.
                           Assert.True(WaitUntil(Function() Not downloadThread.IsAlive))
                           Assert.Equal(colour(Global.CaltaRio.My.Resources.connect3), colour(window.NotifyIcon1.Icon))
                           ' Called on the window's own thread, the switch back takes effect at
                           ' once.
                           window.trayIconNormal()
                           Assert.Equal(colour(Global.CaltaRio.My.Resources.connect0), colour(window.NotifyIcon1.Icon))
                       End Sub)
    End Sub

End Class
