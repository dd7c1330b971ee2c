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
    ''' Every setting back at its default, as on a new installation.
    ''' </summary>
    Public Sub ResetSettings()
        Settings.Reset()
    End Sub

    ''' <summary>
    ''' The main window as My.Forms makes it; under Mono its Shown handler runs inside the constructor.
    ''' </summary>
    Public Function NewMainWindow() As Global.CaltaRio.AgentMainWindow
        Return New Global.CaltaRio.AgentMainWindow()
    End Function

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

End Module
