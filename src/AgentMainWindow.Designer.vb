<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AgentMainWindow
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
        Me.components = New System.ComponentModel.Container()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.DirectoryOutput = New System.Windows.Forms.TextBox()
        Me.UploadStopButton = New System.Windows.Forms.Button()
        Me.UploadStartButton = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DownloadStopButton = New System.Windows.Forms.Button()
        Me.DownloadStartButton = New System.Windows.Forms.Button()
        Me.WebServiceOutput = New System.Windows.Forms.TextBox()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.DateiToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.EinstellungenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.BeendenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HilfeToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.InfoZuLorbevikGDTAgemtToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(12, 27)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Label1)
        Me.SplitContainer1.Panel1.Controls.Add(Me.DirectoryOutput)
        Me.SplitContainer1.Panel1.Controls.Add(Me.UploadStopButton)
        Me.SplitContainer1.Panel1.Controls.Add(Me.UploadStartButton)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DownloadStopButton)
        Me.SplitContainer1.Panel2.Controls.Add(Me.DownloadStartButton)
        Me.SplitContainer1.Panel2.Controls.Add(Me.WebServiceOutput)
        Me.SplitContainer1.Size = New System.Drawing.Size(804, 491)
        Me.SplitContainer1.SplitterDistance = 399
        Me.SplitContainer1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(157, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Upload vom PVS zu Lorbevik"
        '
        'DirectoryOutput
        '
        Me.DirectoryOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DirectoryOutput.Location = New System.Drawing.Point(3, 22)
        Me.DirectoryOutput.MaxLength = 327680
        Me.DirectoryOutput.Multiline = True
        Me.DirectoryOutput.Name = "DirectoryOutput"
        Me.DirectoryOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.DirectoryOutput.Size = New System.Drawing.Size(393, 437)
        Me.DirectoryOutput.TabIndex = 2
        '
        'UploadStopButton
        '
        Me.UploadStopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UploadStopButton.Location = New System.Drawing.Point(87, 465)
        Me.UploadStopButton.Name = "UploadStopButton"
        Me.UploadStopButton.Size = New System.Drawing.Size(75, 23)
        Me.UploadStopButton.TabIndex = 4
        Me.UploadStopButton.Text = "Stop"
        Me.UploadStopButton.UseVisualStyleBackColor = True
        '
        'UploadStartButton
        '
        Me.UploadStartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UploadStartButton.Location = New System.Drawing.Point(6, 465)
        Me.UploadStartButton.Name = "UploadStartButton"
        Me.UploadStartButton.Size = New System.Drawing.Size(75, 23)
        Me.UploadStartButton.TabIndex = 3
        Me.UploadStartButton.Text = "Start"
        Me.UploadStartButton.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(177, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Download von Lorbevik zum PVS"
        '
        'DownloadStopButton
        '
        Me.DownloadStopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DownloadStopButton.Location = New System.Drawing.Point(87, 465)
        Me.DownloadStopButton.Name = "DownloadStopButton"
        Me.DownloadStopButton.Size = New System.Drawing.Size(75, 23)
        Me.DownloadStopButton.TabIndex = 2
        Me.DownloadStopButton.Text = "Stop"
        Me.DownloadStopButton.UseVisualStyleBackColor = True
        '
        'DownloadStartButton
        '
        Me.DownloadStartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.DownloadStartButton.Location = New System.Drawing.Point(6, 465)
        Me.DownloadStartButton.Name = "DownloadStartButton"
        Me.DownloadStartButton.Size = New System.Drawing.Size(75, 23)
        Me.DownloadStartButton.TabIndex = 1
        Me.DownloadStartButton.Text = "Start"
        Me.DownloadStartButton.UseVisualStyleBackColor = True
        '
        'WebServiceOutput
        '
        Me.WebServiceOutput.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebServiceOutput.Location = New System.Drawing.Point(3, 22)
        Me.WebServiceOutput.MaxLength = 327680
        Me.WebServiceOutput.Multiline = True
        Me.WebServiceOutput.Name = "WebServiceOutput"
        Me.WebServiceOutput.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.WebServiceOutput.Size = New System.Drawing.Size(395, 437)
        Me.WebServiceOutput.TabIndex = 0
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.DateiToolStripMenuItem, Me.HilfeToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(828, 24)
        Me.MenuStrip1.TabIndex = 2
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'DateiToolStripMenuItem
        '
        Me.DateiToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EinstellungenToolStripMenuItem, Me.BeendenToolStripMenuItem})
        Me.DateiToolStripMenuItem.Name = "DateiToolStripMenuItem"
        Me.DateiToolStripMenuItem.Size = New System.Drawing.Size(46, 20)
        Me.DateiToolStripMenuItem.Text = "Datei"
        '
        'EinstellungenToolStripMenuItem
        '
        Me.EinstellungenToolStripMenuItem.Name = "EinstellungenToolStripMenuItem"
        Me.EinstellungenToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.EinstellungenToolStripMenuItem.Text = "Einstellungen"
        '
        'BeendenToolStripMenuItem
        '
        Me.BeendenToolStripMenuItem.Name = "BeendenToolStripMenuItem"
        Me.BeendenToolStripMenuItem.Size = New System.Drawing.Size(145, 22)
        Me.BeendenToolStripMenuItem.Text = "Beenden"
        '
        'HilfeToolStripMenuItem
        '
        Me.HilfeToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.InfoZuLorbevikGDTAgemtToolStripMenuItem})
        Me.HilfeToolStripMenuItem.Name = "HilfeToolStripMenuItem"
        Me.HilfeToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HilfeToolStripMenuItem.Text = "Hilfe"
        '
        'InfoZuLorbevikGDTAgemtToolStripMenuItem
        '
        Me.InfoZuLorbevikGDTAgemtToolStripMenuItem.Name = "InfoZuLorbevikGDTAgemtToolStripMenuItem"
        Me.InfoZuLorbevikGDTAgemtToolStripMenuItem.Size = New System.Drawing.Size(229, 22)
        Me.InfoZuLorbevikGDTAgemtToolStripMenuItem.Text = "Info zu CaltaRio"
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'AgentMainWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(828, 543)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "AgentMainWindow"
        Me.Text = "LorbevikGDT"
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel1.PerformLayout()
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        Me.SplitContainer1.ResumeLayout(False)
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents WebServiceOutput As System.Windows.Forms.TextBox
    Friend WithEvents DirectoryOutput As System.Windows.Forms.TextBox
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents DateiToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EinstellungenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BeendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DownloadStartButton As System.Windows.Forms.Button
    Friend WithEvents DownloadStopButton As System.Windows.Forms.Button
    Friend WithEvents UploadStopButton As System.Windows.Forms.Button
    Friend WithEvents UploadStartButton As System.Windows.Forms.Button
    Friend WithEvents HilfeToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents InfoZuLorbevikGDTAgemtToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents NotifyIcon1 As NotifyIcon
End Class
