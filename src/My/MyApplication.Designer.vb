Namespace My
    
    Partial Friend Class MyApplication
        
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Public Sub New()
            MyBase.New(Global.Microsoft.VisualBasic.ApplicationServices.AuthenticationMode.Windows)
            Me.IsSingleInstance = false
            Me.EnableVisualStyles = true
            Me.SaveMySettingsOnExit = true
            Me.ShutDownStyle = Global.Microsoft.VisualBasic.ApplicationServices.ShutdownMode.AfterMainFormCloses
        End Sub
        
        <Global.System.Diagnostics.DebuggerStepThroughAttribute()>  _
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.CaltaRio.AgentMainWindow
            If (My.Settings.Upgraded = False) Then
                My.Settings.Upgrade
                My.Settings.Upgraded = true
            End If
            Me.MainForm = Global.CaltaRio.AgentMainWindow
            Me.MainForm.ShowInTaskbar = false

            For i = 0 To Me.CommandLineArgs.Count - 1
                Dim myArg = Me.CommandLineArgs.Item(i)

                If Len(myArg) > 0 Then
                    If String.Compare(myArg, "/minimized", True) = 0 OrElse String.Compare(myArg, "-minimized", True) = 0 Then
                        Me.MainForm.WindowState = FormWindowState.Minimized
                        Me.startMinimized = True
                    Else
                        MsgBox("Unbekannter Parameter """ & myArg & """.")
                    End If
                End If
            Next
        End Sub
        
        Public startMinimized As Boolean = False
    End Class
End Namespace
