<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
	Inherits System.Windows.Forms.Form

	'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

	'Richiesto da Progettazione Windows Form
	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
           Me.components = New System.ComponentModel.Container()
           Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
           Me.Url = New System.Windows.Forms.TextBox()
           Me.TextMsg = New System.Windows.Forms.TextBox()
           Me.Log = New System.Windows.Forms.TextBox()
           Me.lAddress = New System.Windows.Forms.Label()
           Me.sText = New System.Windows.Forms.Label()
           Me.StatusBar = New System.Windows.Forms.Label()
           Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
           Me.Ok = New System.Windows.Forms.Button()
           Me.MainMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
           Me.mnConnect = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnDisconnect = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnStopFiles = New System.Windows.Forms.ToolStripMenuItem()
           Me.mS0 = New System.Windows.Forms.ToolStripSeparator()
           Me.mnAddFiles = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnPasteFiles = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnSelectFolder = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnClearLog = New System.Windows.Forms.ToolStripMenuItem()
           Me.mS1 = New System.Windows.Forms.ToolStripSeparator()
           Me.mnOptions = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnNotifyEvents = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnNotifyMessages = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnPlaySounds = New System.Windows.Forms.ToolStripMenuItem()
           Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
           Me.mnAutoConnect = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnStartMinimized = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnDebugMode = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnReadOnly = New System.Windows.Forms.ToolStripMenuItem()
           Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
           Me.mnSaveConfig = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnShow = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnHelp = New System.Windows.Forms.ToolStripMenuItem()
           Me.mnS2 = New System.Windows.Forms.ToolStripSeparator()
           Me.mnExit = New System.Windows.Forms.ToolStripMenuItem()
           Me.Timer = New System.Windows.Forms.Timer(Me.components)
           Me.NotifyIcon = New System.Windows.Forms.NotifyIcon(Me.components)
           Me.FolderBrowser = New System.Windows.Forms.FolderBrowserDialog()
           Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
           Me.ProgressBar = New FileXare.ProgressBarText()
           Me.SendMsg = New FileXare.ButtonFlat()
           Me.State = New FileXare.ButtonFlat()
           Me.AddFiles = New FileXare.ButtonFlat()
           Me.MainMenu.SuspendLayout()
           Me.SuspendLayout()
           '
           'Url
           '
           Me.Url.AcceptsReturn = True
           Me.Url.AllowDrop = True
           Me.Url.BackColor = System.Drawing.SystemColors.Window
           Me.Url.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
           Me.Url.Cursor = System.Windows.Forms.Cursors.IBeam
           Me.Url.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.Url.ForeColor = System.Drawing.SystemColors.WindowText
           Me.Url.Location = New System.Drawing.Point(67, 10)
           Me.Url.MaxLength = 0
           Me.Url.Name = "Url"
           Me.Url.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.Url.Size = New System.Drawing.Size(190, 23)
           Me.Url.TabIndex = 0
           Me.ToolTip.SetToolTip(Me.Url, "Type the address or the IP of the remote computer")
           '
           'TextMsg
           '
           Me.TextMsg.AcceptsReturn = True
           Me.TextMsg.AllowDrop = True
           Me.TextMsg.BackColor = System.Drawing.SystemColors.Window
           Me.TextMsg.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
           Me.TextMsg.Cursor = System.Windows.Forms.Cursors.IBeam
           Me.TextMsg.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.TextMsg.ForeColor = System.Drawing.SystemColors.WindowText
           Me.TextMsg.Location = New System.Drawing.Point(37, 233)
           Me.TextMsg.MaxLength = 0
           Me.TextMsg.Name = "TextMsg"
           Me.TextMsg.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.TextMsg.Size = New System.Drawing.Size(335, 23)
           Me.TextMsg.TabIndex = 3
           Me.ToolTip.SetToolTip(Me.TextMsg, "Type a message and press ""Enter"" to send it to the remote computer")
           '
           'Log
           '
           Me.Log.AcceptsReturn = True
           Me.Log.AllowDrop = True
           Me.Log.BackColor = System.Drawing.SystemColors.Control
           Me.Log.BorderStyle = System.Windows.Forms.BorderStyle.None
           Me.Log.Cursor = System.Windows.Forms.Cursors.IBeam
           Me.Log.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.Log.ForeColor = System.Drawing.SystemColors.WindowText
           Me.Log.Location = New System.Drawing.Point(12, 103)
           Me.Log.MaxLength = 0
           Me.Log.Multiline = True
           Me.Log.Name = "Log"
           Me.Log.ReadOnly = True
           Me.Log.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.Log.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
           Me.Log.Size = New System.Drawing.Size(360, 125)
           Me.Log.TabIndex = 2
           '
           'lAddress
           '
           Me.lAddress.AllowDrop = True
           Me.lAddress.AutoSize = True
           Me.lAddress.BackColor = System.Drawing.SystemColors.Control
           Me.lAddress.Cursor = System.Windows.Forms.Cursors.Default
           Me.lAddress.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.lAddress.ForeColor = System.Drawing.SystemColors.ControlText
           Me.lAddress.Location = New System.Drawing.Point(12, 12)
           Me.lAddress.Name = "lAddress"
           Me.lAddress.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.lAddress.Size = New System.Drawing.Size(49, 15)
           Me.lAddress.TabIndex = 5
           Me.lAddress.Text = "Address"
           '
           'sText
           '
           Me.sText.AllowDrop = True
           Me.sText.BackColor = System.Drawing.SystemColors.Control
           Me.sText.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
           Me.sText.Cursor = System.Windows.Forms.Cursors.Default
           Me.sText.ForeColor = System.Drawing.SystemColors.ControlText
           Me.sText.Location = New System.Drawing.Point(12, 95)
           Me.sText.Name = "sText"
           Me.sText.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.sText.Size = New System.Drawing.Size(360, 3)
           Me.sText.TabIndex = 10
           '
           'StatusBar
           '
           Me.StatusBar.AllowDrop = True
           Me.StatusBar.AutoEllipsis = True
           Me.StatusBar.BackColor = System.Drawing.Color.Transparent
           Me.StatusBar.Cursor = System.Windows.Forms.Cursors.Default
           Me.StatusBar.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.StatusBar.ForeColor = System.Drawing.SystemColors.WindowText
           Me.StatusBar.Location = New System.Drawing.Point(42, 42)
           Me.StatusBar.Name = "StatusBar"
           Me.StatusBar.RightToLeft = System.Windows.Forms.RightToLeft.No
           Me.StatusBar.Size = New System.Drawing.Size(330, 17)
           Me.StatusBar.TabIndex = 6
           '
           'Ok
           '
           Me.Ok.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.Ok.Location = New System.Drawing.Point(292, 9)
           Me.Ok.Name = "Ok"
           Me.Ok.Size = New System.Drawing.Size(80, 25)
           Me.Ok.TabIndex = 1
           Me.Ok.Text = "Connect"
           Me.ToolTip.SetToolTip(Me.Ok, "Connect to the remote computer")
           Me.Ok.UseVisualStyleBackColor = True
           '
           'MainMenu
           '
           Me.MainMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnConnect, Me.mnDisconnect, Me.mnStopFiles, Me.mS0, Me.mnAddFiles, Me.mnPasteFiles, Me.mnSelectFolder, Me.mnClearLog, Me.mS1, Me.mnOptions, Me.mnShow, Me.mnHelp, Me.mnS2, Me.mnExit})
           Me.MainMenu.Name = "ContextMenu"
           Me.MainMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional
           Me.MainMenu.ShowCheckMargin = True
           Me.MainMenu.ShowImageMargin = False
           Me.MainMenu.Size = New System.Drawing.Size(156, 264)
           '
           'mnConnect
           '
           Me.mnConnect.Name = "mnConnect"
           Me.mnConnect.Size = New System.Drawing.Size(155, 22)
           Me.mnConnect.Text = "Connect"
           '
           'mnDisconnect
           '
           Me.mnDisconnect.Name = "mnDisconnect"
           Me.mnDisconnect.Size = New System.Drawing.Size(155, 22)
           Me.mnDisconnect.Text = "Disconnect"
           '
           'mnStopFiles
           '
           Me.mnStopFiles.Name = "mnStopFiles"
           Me.mnStopFiles.Size = New System.Drawing.Size(155, 22)
           Me.mnStopFiles.Text = "Stop"
           '
           'mS0
           '
           Me.mS0.Name = "mS0"
           Me.mS0.Size = New System.Drawing.Size(152, 6)
           '
           'mnAddFiles
           '
           Me.mnAddFiles.Name = "mnAddFiles"
           Me.mnAddFiles.Size = New System.Drawing.Size(155, 22)
           Me.mnAddFiles.Text = "Send files …"
           '
           'mnPasteFiles
           '
           Me.mnPasteFiles.Name = "mnPasteFiles"
           Me.mnPasteFiles.Size = New System.Drawing.Size(155, 22)
           Me.mnPasteFiles.Text = "Paste files"
           '
           'mnSelectFolder
           '
           Me.mnSelectFolder.Name = "mnSelectFolder"
           Me.mnSelectFolder.Size = New System.Drawing.Size(155, 22)
           Me.mnSelectFolder.Text = "Select folder …"
           '
           'mnClearLog
           '
           Me.mnClearLog.Name = "mnClearLog"
           Me.mnClearLog.Size = New System.Drawing.Size(155, 22)
           Me.mnClearLog.Text = "Clear messages"
           '
           'mS1
           '
           Me.mS1.Name = "mS1"
           Me.mS1.Size = New System.Drawing.Size(152, 6)
           '
           'mnOptions
           '
           Me.mnOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnNotifyEvents, Me.mnNotifyMessages, Me.mnPlaySounds, Me.ToolStripMenuItem1, Me.mnAutoConnect, Me.mnStartMinimized, Me.mnDebugMode, Me.mnReadOnly, Me.ToolStripMenuItem2, Me.mnSaveConfig})
           Me.mnOptions.Name = "mnOptions"
           Me.mnOptions.Size = New System.Drawing.Size(155, 22)
           Me.mnOptions.Text = "Options"
           '
           'mnNotifyEvents
           '
           Me.mnNotifyEvents.Name = "mnNotifyEvents"
           Me.mnNotifyEvents.Size = New System.Drawing.Size(161, 22)
           Me.mnNotifyEvents.Text = "Notify events"
           '
           'mnNotifyMessages
           '
           Me.mnNotifyMessages.Name = "mnNotifyMessages"
           Me.mnNotifyMessages.Size = New System.Drawing.Size(161, 22)
           Me.mnNotifyMessages.Text = "Notify messages"
           '
           'mnPlaySounds
           '
           Me.mnPlaySounds.Name = "mnPlaySounds"
           Me.mnPlaySounds.Size = New System.Drawing.Size(161, 22)
           Me.mnPlaySounds.Text = "Play sounds"
           '
           'ToolStripMenuItem1
           '
           Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
           Me.ToolStripMenuItem1.Size = New System.Drawing.Size(158, 6)
           '
           'mnAutoConnect
           '
           Me.mnAutoConnect.Name = "mnAutoConnect"
           Me.mnAutoConnect.Size = New System.Drawing.Size(161, 22)
           Me.mnAutoConnect.Text = "Auto connect"
           '
           'mnStartMinimized
           '
           Me.mnStartMinimized.Name = "mnStartMinimized"
           Me.mnStartMinimized.Size = New System.Drawing.Size(161, 22)
           Me.mnStartMinimized.Text = "Start minimized"
           '
           'mnDebugMode
           '
           Me.mnDebugMode.Name = "mnDebugMode"
           Me.mnDebugMode.Size = New System.Drawing.Size(161, 22)
           Me.mnDebugMode.Text = "Debug mode"
           '
           'mnReadOnly
           '
           Me.mnReadOnly.Name = "mnReadOnly"
           Me.mnReadOnly.Size = New System.Drawing.Size(161, 22)
           Me.mnReadOnly.Text = "Read only"
           '
           'ToolStripMenuItem2
           '
           Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
           Me.ToolStripMenuItem2.Size = New System.Drawing.Size(158, 6)
           '
           'mnSaveConfig
           '
           Me.mnSaveConfig.Name = "mnSaveConfig"
           Me.mnSaveConfig.Size = New System.Drawing.Size(161, 22)
           Me.mnSaveConfig.Text = "Save config"
           '
           'mnShow
           '
           Me.mnShow.Name = "mnShow"
           Me.mnShow.Size = New System.Drawing.Size(155, 22)
           Me.mnShow.Text = "Hide window"
           '
           'mnHelp
           '
           Me.mnHelp.Name = "mnHelp"
           Me.mnHelp.Size = New System.Drawing.Size(155, 22)
           Me.mnHelp.Text = "Help"
           '
           'mnS2
           '
           Me.mnS2.Name = "mnS2"
           Me.mnS2.Size = New System.Drawing.Size(152, 6)
           '
           'mnExit
           '
           Me.mnExit.Name = "mnExit"
           Me.mnExit.Size = New System.Drawing.Size(155, 22)
           Me.mnExit.Text = "Exit"
           '
           'Timer
           '
           Me.Timer.Enabled = True
           Me.Timer.Interval = 10
           '
           'NotifyIcon
           '
           Me.NotifyIcon.BalloonTipIcon = System.Windows.Forms.ToolTipIcon.Info
           Me.NotifyIcon.BalloonTipTitle = "FileXare"
           Me.NotifyIcon.ContextMenuStrip = Me.MainMenu
           Me.NotifyIcon.Icon = CType(resources.GetObject("NotifyIcon.Icon"), System.Drawing.Icon)
           Me.NotifyIcon.Text = "FileXare"
           Me.NotifyIcon.Visible = True
           '
           'FolderBrowser
           '
           Me.FolderBrowser.Description = "Select the folder where the files will be saved:"
           '
           'OpenFileDialog
           '
           Me.OpenFileDialog.DereferenceLinks = False
           Me.OpenFileDialog.Filter = "All files|*|Text files|*.txt;*.pdf;*.doc|Image files|*.png;*.jpg;*.bmp;*.gif|Aud" & _
               "io files|*.mp3;*.wav|Video files|*.avi;*.mpg;*.wmv|Compressed files|*.zip;*.rar;" & _
               "*.7z;*.tar;*.gz"
           Me.OpenFileDialog.Multiselect = True
           '
           'ProgressBar
           '
           Me.ProgressBar.ForeColor = System.Drawing.SystemColors.ControlText
           Me.ProgressBar.Location = New System.Drawing.Point(12, 66)
           Me.ProgressBar.Maximum = 1000
           Me.ProgressBar.Name = "ProgressBar"
           Me.ProgressBar.Size = New System.Drawing.Size(360, 21)
           Me.ProgressBar.TabIndex = 43
           Me.ProgressBar.Text = Nothing
           Me.ProgressBar.Visible = False
           '
           'SendMsg
           '
           Me.SendMsg.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
           Me.SendMsg.FlatAppearance.BorderSize = 0
           Me.SendMsg.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
           Me.SendMsg.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
           Me.SendMsg.FlatStyle = System.Windows.Forms.FlatStyle.Flat
           Me.SendMsg.Image = My.Resources.Resources.SendMsg
           Me.SendMsg.Location = New System.Drawing.Point(9, 233)
           Me.SendMsg.Name = "SendMsg"
           Me.SendMsg.PressedImage = My.Resources.Resources.Pressed
           Me.SendMsg.Size = New System.Drawing.Size(23, 23)
           Me.SendMsg.TabIndex = 42
           Me.ToolTip.SetToolTip(Me.SendMsg, "Send a message to the remote computer")
           Me.SendMsg.UnPressedImage = My.Resources.Resources.UnPressed
           Me.SendMsg.UseVisualStyleBackColor = True
           '
           'State
           '
           Me.State.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
           Me.State.FlatAppearance.BorderSize = 0
           Me.State.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
           Me.State.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
           Me.State.FlatStyle = System.Windows.Forms.FlatStyle.Flat
           Me.State.Image = My.Resources.Resources.Disconnect
           Me.State.Location = New System.Drawing.Point(14, 39)
           Me.State.Name = "State"
           Me.State.PressedImage = My.Resources.Resources.Pressed
           Me.State.Size = New System.Drawing.Size(23, 23)
           Me.State.TabIndex = 41
           Me.ToolTip.SetToolTip(Me.State, "Show configuration menu")
           Me.State.UnPressedImage = My.Resources.Resources.UnPressed
           Me.State.UseVisualStyleBackColor = True
           '
           'AddFiles
           '
           Me.AddFiles.FlatAppearance.BorderColor = System.Drawing.SystemColors.Control
           Me.AddFiles.FlatAppearance.BorderSize = 0
           Me.AddFiles.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.Control
           Me.AddFiles.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control
           Me.AddFiles.FlatStyle = System.Windows.Forms.FlatStyle.Flat
           Me.AddFiles.Image = My.Resources.Resources.SendFiles
           Me.AddFiles.Location = New System.Drawing.Point(264, 10)
           Me.AddFiles.Name = "AddFiles"
           Me.AddFiles.PressedImage = My.Resources.Resources.Pressed
           Me.AddFiles.Size = New System.Drawing.Size(23, 23)
           Me.AddFiles.TabIndex = 40
           Me.ToolTip.SetToolTip(Me.AddFiles, "Send files to the remote computer")
           Me.AddFiles.UnPressedImage = My.Resources.Resources.UnPressed
           Me.AddFiles.UseVisualStyleBackColor = True
           '
           'MainForm
           '
           Me.AllowDrop = True
           Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
           Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
           Me.BackColor = System.Drawing.SystemColors.Control
           Me.ClientSize = New System.Drawing.Size(384, 264)
           Me.Controls.Add(Me.ProgressBar)
           Me.Controls.Add(Me.SendMsg)
           Me.Controls.Add(Me.State)
           Me.Controls.Add(Me.AddFiles)
           Me.Controls.Add(Me.Ok)
           Me.Controls.Add(Me.Url)
           Me.Controls.Add(Me.TextMsg)
           Me.Controls.Add(Me.Log)
           Me.Controls.Add(Me.sText)
           Me.Controls.Add(Me.StatusBar)
           Me.Controls.Add(Me.lAddress)
           Me.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
           Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
           Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
           Me.KeyPreview = True
           Me.Location = New System.Drawing.Point(10, 10)
           Me.MaximizeBox = False
           Me.Name = "MainForm"
           Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
           Me.Text = "FileXare"
           Me.MainMenu.ResumeLayout(False)
           Me.ResumeLayout(False)
           Me.PerformLayout()

       End Sub
	Friend WithEvents Url As System.Windows.Forms.TextBox
	Friend WithEvents Ok As System.Windows.Forms.Button
	Friend WithEvents TextMsg As System.Windows.Forms.TextBox
	Friend WithEvents Log As System.Windows.Forms.TextBox
	Friend WithEvents lAddress As System.Windows.Forms.Label
	Friend WithEvents sText As System.Windows.Forms.Label
	Friend WithEvents StatusBar As System.Windows.Forms.Label
	Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
	Friend WithEvents MainMenu As System.Windows.Forms.ContextMenuStrip
	Friend WithEvents mnConnect As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnDisconnect As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnStopFiles As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mS0 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnAddFiles As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnPasteFiles As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnClearLog As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnSelectFolder As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mS1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnOptions As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnNotifyEvents As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnNotifyMessages As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnPlaySounds As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnAutoConnect As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnStartMinimized As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnDebugMode As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnReadOnly As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnSaveConfig As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnShow As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnHelp As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents mnS2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents mnExit As System.Windows.Forms.ToolStripMenuItem
	Friend WithEvents Timer As System.Windows.Forms.Timer
	Friend WithEvents NotifyIcon As System.Windows.Forms.NotifyIcon
	Friend WithEvents FolderBrowser As System.Windows.Forms.FolderBrowserDialog
	Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
	Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
	Friend WithEvents AddFiles As FileXare.ButtonFlat
	Friend WithEvents State As FileXare.ButtonFlat
	Friend WithEvents SendMsg As FileXare.ButtonFlat
	Friend WithEvents ProgressBar As FileXare.ProgressBarText

End Class
