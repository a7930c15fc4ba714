Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'NOTE: Dette dokumentet er laget med Windows Forms.
    'Det kan endres med Windows Forms eller en tekstbehandler.  
    'Bruk helst ikke kodeverktøyet i Visual studio .NET til å endre det.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.grpOptConnect = New System.Windows.Forms.GroupBox
        Me.grpTimer = New System.Windows.Forms.GroupBox
        Me.cmdTimerReset = New System.Windows.Forms.Button
        Me.cmdTimerStartStop = New System.Windows.Forms.Button
        Me.cmdSecurityClear = New System.Windows.Forms.Button
        Me.grpXmitTime = New System.Windows.Forms.GroupBox
        Me.cmdXmitReset = New System.Windows.Forms.Button
        Me.chkOptFtpPassive = New System.Windows.Forms.CheckBox
        Me.txtSessionKey = New System.Windows.Forms.TextBox
        Me.cmdGenKey = New System.Windows.Forms.Button
        Me.grpLocalTime = New System.Windows.Forms.GroupBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.picBandwidthAlert = New System.Windows.Forms.PictureBox
        Me.Label51 = New System.Windows.Forms.Label
        Me.picOnline = New System.Windows.Forms.PictureBox
        Me.txtFtpPassword = New System.Windows.Forms.TextBox
        Me.lblAverageSpeed = New System.Windows.Forms.Label
        Me.lstStatus = New System.Windows.Forms.ListBox
        Me.lblTotalTransfered = New System.Windows.Forms.Label
        Me.txtFtpUser = New System.Windows.Forms.TextBox
        Me.picReady = New System.Windows.Forms.PictureBox
        Me.Label52 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.chkOptFtpRetryEnabled = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label50 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboLiveAudio = New System.Windows.Forms.ComboBox
        Me.Label47 = New System.Windows.Forms.Label
        Me.cmdReloadMp3 = New System.Windows.Forms.Button
        Me.Label9 = New System.Windows.Forms.Label
        Me.txtMp3Folder = New System.Windows.Forms.TextBox
        Me.txtJpgFolder = New System.Windows.Forms.TextBox
        Me.cmdReloadJpg = New System.Windows.Forms.Button
        Me.Label7 = New System.Windows.Forms.Label
        Me.trkPlaybackLevel = New System.Windows.Forms.TrackBar
        Me.chkRecurseJpg = New System.Windows.Forms.CheckBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.chkDisplayJpg = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.chkJpg = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.trkInputLevel = New System.Windows.Forms.TrackBar
        Me.chkRecurseMp3 = New System.Windows.Forms.CheckBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lnkHome = New System.Windows.Forms.LinkLabel
        Me.lblMp3Caption = New System.Windows.Forms.Label
        Me.ImageMeter = New KA.Audio.VuMeter
        Me.VuRight = New KA.Audio.VuMeter
        Me.VuLeft = New KA.Audio.VuMeter
        Me.cboAudioSource = New System.Windows.Forms.ComboBox
        Me.cmdPlayMp3 = New System.Windows.Forms.Button
        Me.cmdMp3Folder = New System.Windows.Forms.Button
        Me.cmdJpgFolder = New System.Windows.Forms.Button
        Me.txtAudioRecordFolder = New System.Windows.Forms.TextBox
        Me.cmdAudioRecordFolder = New System.Windows.Forms.Button
        Me.cmdAudioRecord = New System.Windows.Forms.Button
        Me.timRefreshUI = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.mnuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileSave = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileSaveAs = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCommand = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCommandStart = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCommandStop = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuCommandSrvManagement = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpWebHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuHelpWebFAQ = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.cmdOpenSettings = New System.Windows.Forms.ToolStripButton
        Me.cmdSaveSettings = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.cboPreset = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.cmdStartStream = New System.Windows.Forms.ToolStripButton
        Me.cmdStopStream = New System.Windows.Forms.ToolStripButton
        Me.lblJpgCaption = New System.Windows.Forms.Label
        Me.grpImage = New System.Windows.Forms.GroupBox
        Me.grpImgSrcFiles = New System.Windows.Forms.GroupBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.picGenImage = New System.Windows.Forms.PictureBox
        Me.grpAudio = New System.Windows.Forms.GroupBox
        Me.grpAudioRecord = New System.Windows.Forms.GroupBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.grpAudioLevels = New System.Windows.Forms.GroupBox
        Me.grpAudioSrcLive = New System.Windows.Forms.GroupBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.grpAudioSrcFiles = New System.Windows.Forms.GroupBox
        Me.timClocks = New System.Windows.Forms.Timer(Me.components)
        Me.txtFtpDir = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.TxtFtpHost = New System.Windows.Forms.TextBox
        Me.clockAudioRecord = New Clock
        Me.txtPlaybackLevel = New NumericTextBox
        Me.txtMp3SamplingRate = New NumericTextBox
        Me.txtInputLevel = New NumericTextBox
        Me.txtMp3Bitrate = New NumericTextBox
        Me.txtMp3Timing = New NumericTextBox
        Me.txtMp3Speed = New NumericTextBox
        Me.txtJpgTiming = New NumericTextBox
        Me.txtJpgQuality = New NumericTextBox
        Me.txtJpgWidth = New NumericTextBox
        Me.txtJpgHeight = New NumericTextBox
        Me.txtJpgSpeed = New NumericTextBox
        Me.ClockTimer = New Clock
        Me.ClockXmit = New Clock
        Me.ClockLocal = New Clock
        Me.txtOptFtpRetryDelay = New NumericTextBox
        Me.grpOptConnect.SuspendLayout()
        Me.grpTimer.SuspendLayout()
        Me.grpXmitTime.SuspendLayout()
        Me.grpLocalTime.SuspendLayout()
        CType(Me.picBandwidthAlert, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picOnline, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picReady, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkPlaybackLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkInputLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.grpImage.SuspendLayout()
        Me.grpImgSrcFiles.SuspendLayout()
        CType(Me.picGenImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpAudio.SuspendLayout()
        Me.grpAudioRecord.SuspendLayout()
        Me.grpAudioLevels.SuspendLayout()
        Me.grpAudioSrcLive.SuspendLayout()
        Me.grpAudioSrcFiles.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpOptConnect
        '
        Me.grpOptConnect.Controls.Add(Me.TxtFtpHost)
        Me.grpOptConnect.Controls.Add(Me.txtFtpDir)
        Me.grpOptConnect.Controls.Add(Me.Label27)
        Me.grpOptConnect.Controls.Add(Me.grpTimer)
        Me.grpOptConnect.Controls.Add(Me.cmdSecurityClear)
        Me.grpOptConnect.Controls.Add(Me.grpXmitTime)
        Me.grpOptConnect.Controls.Add(Me.chkOptFtpPassive)
        Me.grpOptConnect.Controls.Add(Me.txtSessionKey)
        Me.grpOptConnect.Controls.Add(Me.cmdGenKey)
        Me.grpOptConnect.Controls.Add(Me.grpLocalTime)
        Me.grpOptConnect.Controls.Add(Me.Label4)
        Me.grpOptConnect.Controls.Add(Me.Label21)
        Me.grpOptConnect.Controls.Add(Me.picBandwidthAlert)
        Me.grpOptConnect.Controls.Add(Me.Label51)
        Me.grpOptConnect.Controls.Add(Me.picOnline)
        Me.grpOptConnect.Controls.Add(Me.txtFtpPassword)
        Me.grpOptConnect.Controls.Add(Me.lblAverageSpeed)
        Me.grpOptConnect.Controls.Add(Me.lstStatus)
        Me.grpOptConnect.Controls.Add(Me.txtOptFtpRetryDelay)
        Me.grpOptConnect.Controls.Add(Me.lblTotalTransfered)
        Me.grpOptConnect.Controls.Add(Me.txtFtpUser)
        Me.grpOptConnect.Controls.Add(Me.picReady)
        Me.grpOptConnect.Controls.Add(Me.Label52)
        Me.grpOptConnect.Controls.Add(Me.Label3)
        Me.grpOptConnect.Controls.Add(Me.chkOptFtpRetryEnabled)
        Me.grpOptConnect.Controls.Add(Me.Label2)
        Me.grpOptConnect.Controls.Add(Me.Label50)
        Me.grpOptConnect.Controls.Add(Me.Label1)
        Me.grpOptConnect.Location = New System.Drawing.Point(0, 52)
        Me.grpOptConnect.Name = "grpOptConnect"
        Me.grpOptConnect.Size = New System.Drawing.Size(896, 173)
        Me.grpOptConnect.TabIndex = 2
        Me.grpOptConnect.TabStop = False
        Me.grpOptConnect.Text = "FTP Connection"
        '
        'grpTimer
        '
        Me.grpTimer.Controls.Add(Me.cmdTimerReset)
        Me.grpTimer.Controls.Add(Me.cmdTimerStartStop)
        Me.grpTimer.Controls.Add(Me.ClockTimer)
        Me.grpTimer.Location = New System.Drawing.Point(731, 16)
        Me.grpTimer.Name = "grpTimer"
        Me.grpTimer.Size = New System.Drawing.Size(151, 43)
        Me.grpTimer.TabIndex = 21
        Me.grpTimer.TabStop = False
        Me.grpTimer.Text = "Timer"
        '
        'cmdTimerReset
        '
        Me.cmdTimerReset.BackColor = System.Drawing.SystemColors.Control
        Me.cmdTimerReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTimerReset.Location = New System.Drawing.Point(122, 27)
        Me.cmdTimerReset.Name = "cmdTimerReset"
        Me.cmdTimerReset.Size = New System.Drawing.Size(17, 10)
        Me.cmdTimerReset.TabIndex = 2
        Me.cmdTimerReset.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdTimerReset, "Reset Timer")
        Me.cmdTimerReset.UseVisualStyleBackColor = False
        '
        'cmdTimerStartStop
        '
        Me.cmdTimerStartStop.BackColor = System.Drawing.Color.Beige
        Me.cmdTimerStartStop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdTimerStartStop.Location = New System.Drawing.Point(122, 14)
        Me.cmdTimerStartStop.Name = "cmdTimerStartStop"
        Me.cmdTimerStartStop.Size = New System.Drawing.Size(17, 10)
        Me.cmdTimerStartStop.TabIndex = 1
        Me.cmdTimerStartStop.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdTimerStartStop, "Start/Stop timer")
        Me.cmdTimerStartStop.UseVisualStyleBackColor = False
        '
        'cmdSecurityClear
        '
        Me.cmdSecurityClear.BackColor = System.Drawing.Color.Beige
        Me.cmdSecurityClear.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdSecurityClear.Location = New System.Drawing.Point(353, 95)
        Me.cmdSecurityClear.Name = "cmdSecurityClear"
        Me.cmdSecurityClear.Size = New System.Drawing.Size(68, 22)
        Me.cmdSecurityClear.TabIndex = MIN_AUDIO_BANDWIDTH
        Me.cmdSecurityClear.Text = "&Clear Key"
        Me.cmdSecurityClear.UseVisualStyleBackColor = False
        '
        'grpXmitTime
        '
        Me.grpXmitTime.Controls.Add(Me.cmdXmitReset)
        Me.grpXmitTime.Controls.Add(Me.ClockXmit)
        Me.grpXmitTime.Location = New System.Drawing.Point(571, 16)
        Me.grpXmitTime.Name = "grpXmitTime"
        Me.grpXmitTime.Size = New System.Drawing.Size(151, 43)
        Me.grpXmitTime.TabIndex = 20
        Me.grpXmitTime.TabStop = False
        Me.grpXmitTime.Text = "Xmit Time"
        '
        'cmdXmitReset
        '
        Me.cmdXmitReset.BackColor = System.Drawing.SystemColors.Control
        Me.cmdXmitReset.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdXmitReset.Location = New System.Drawing.Point(122, 27)
        Me.cmdXmitReset.Name = "cmdXmitReset"
        Me.cmdXmitReset.Size = New System.Drawing.Size(17, 10)
        Me.cmdXmitReset.TabIndex = 1
        Me.cmdXmitReset.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdXmitReset, "Reset Xmit Timer")
        Me.cmdXmitReset.UseVisualStyleBackColor = False
        '
        'chkOptFtpPassive
        '
        Me.chkOptFtpPassive.BackColor = System.Drawing.SystemColors.Control
        Me.chkOptFtpPassive.Location = New System.Drawing.Point(405, 69)
        Me.chkOptFtpPassive.Name = "chkOptFtpPassive"
        Me.chkOptFtpPassive.Size = New System.Drawing.Size(16, 16)
        Me.chkOptFtpPassive.TabIndex = 14
        Me.ToolTip1.SetToolTip(Me.chkOptFtpPassive, "Check this box to view images while they are transmitted")
        Me.chkOptFtpPassive.UseVisualStyleBackColor = False
        '
        'txtSessionKey
        '
        Me.txtSessionKey.BackColor = System.Drawing.Color.Beige
        Me.txtSessionKey.Location = New System.Drawing.Point(53, 95)
        Me.txtSessionKey.Name = "txtSessionKey"
        Me.txtSessionKey.Size = New System.Drawing.Size(218, 20)
        Me.txtSessionKey.TabIndex = 16
        '
        'cmdGenKey
        '
        Me.cmdGenKey.BackColor = System.Drawing.Color.Beige
        Me.cmdGenKey.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdGenKey.Location = New System.Drawing.Point(277, 95)
        Me.cmdGenKey.Name = "cmdGenKey"
        Me.cmdGenKey.Size = New System.Drawing.Size(68, 22)
        Me.cmdGenKey.TabIndex = 17
        Me.cmdGenKey.Text = "&Generate"
        Me.cmdGenKey.UseVisualStyleBackColor = False
        '
        'grpLocalTime
        '
        Me.grpLocalTime.Controls.Add(Me.ClockLocal)
        Me.grpLocalTime.Location = New System.Drawing.Point(440, 16)
        Me.grpLocalTime.Name = "grpLocalTime"
        Me.grpLocalTime.Size = New System.Drawing.Size(125, 43)
        Me.grpLocalTime.TabIndex = 19
        Me.grpLocalTime.TabStop = False
        Me.grpLocalTime.Text = "Local Time"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(17, 95)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 16)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Key:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(305, 70)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(100, 16)
        Me.Label21.TabIndex = 13
        Me.Label21.Text = "Use passive mode:"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'picBandwidthAlert
        '
        Me.picBandwidthAlert.BackColor = System.Drawing.Color.Black
        Me.picBandwidthAlert.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picBandwidthAlert.Location = New System.Drawing.Point(91, 134)
        Me.picBandwidthAlert.Name = "picBandwidthAlert"
        Me.picBandwidthAlert.Size = New System.Drawing.Size(80, 28)
        Me.picBandwidthAlert.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picBandwidthAlert.TabIndex = 63
        Me.picBandwidthAlert.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picBandwidthAlert, "Low speed alert")
        '
        'Label51
        '
        Me.Label51.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label51.Location = New System.Drawing.Point(244, 72)
        Me.Label51.Name = "Label51"
        Me.Label51.Size = New System.Drawing.Size(57, 12)
        Me.Label51.TabIndex = 12
        Me.Label51.Text = "(seconds)"
        '
        'picOnline
        '
        Me.picOnline.BackColor = System.Drawing.Color.Black
        Me.picOnline.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picOnline.Location = New System.Drawing.Point(5, 134)
        Me.picOnline.Name = "picOnline"
        Me.picOnline.Size = New System.Drawing.Size(80, 28)
        Me.picOnline.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picOnline.TabIndex = 62
        Me.picOnline.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picOnline, "Connection status")
        '
        'txtFtpPassword
        '
        Me.txtFtpPassword.BackColor = System.Drawing.Color.Beige
        Me.txtFtpPassword.Location = New System.Drawing.Point(301, 43)
        Me.txtFtpPassword.Name = "txtFtpPassword"
        Me.txtFtpPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtFtpPassword.Size = New System.Drawing.Size(120, 20)
        Me.txtFtpPassword.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.txtFtpPassword, "Your FTP password")
        '
        'lblAverageSpeed
        '
        Me.lblAverageSpeed.BackColor = System.Drawing.Color.Black
        Me.lblAverageSpeed.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblAverageSpeed.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAverageSpeed.ForeColor = System.Drawing.Color.Chartreuse
        Me.lblAverageSpeed.Location = New System.Drawing.Point(263, 134)
        Me.lblAverageSpeed.Name = "lblAverageSpeed"
        Me.lblAverageSpeed.Size = New System.Drawing.Size(80, 28)
        Me.lblAverageSpeed.TabIndex = MIN_AUDIO_BANDWIDTH
        Me.lblAverageSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.lblAverageSpeed, "Transmission speed")
        '
        'lstStatus
        '
        Me.lstStatus.BackColor = System.Drawing.Color.Black
        Me.lstStatus.ForeColor = System.Drawing.Color.Chartreuse
        Me.lstStatus.HorizontalScrollbar = True
        Me.lstStatus.IntegralHeight = False
        Me.lstStatus.Location = New System.Drawing.Point(439, 62)
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.Size = New System.Drawing.Size(443, 100)
        Me.lstStatus.TabIndex = 22
        Me.lstStatus.TabStop = False
        Me.ToolTip1.SetToolTip(Me.lstStatus, "Broadcast status messages")
        '
        'lblTotalTransfered
        '
        Me.lblTotalTransfered.BackColor = System.Drawing.Color.Black
        Me.lblTotalTransfered.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTotalTransfered.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTotalTransfered.ForeColor = System.Drawing.Color.Chartreuse
        Me.lblTotalTransfered.Location = New System.Drawing.Point(177, 134)
        Me.lblTotalTransfered.Name = "lblTotalTransfered"
        Me.lblTotalTransfered.Size = New System.Drawing.Size(80, 28)
        Me.lblTotalTransfered.TabIndex = 17
        Me.lblTotalTransfered.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.lblTotalTransfered, "KBytes sent")
        '
        'txtFtpUser
        '
        Me.txtFtpUser.BackColor = System.Drawing.Color.Beige
        Me.txtFtpUser.Location = New System.Drawing.Point(53, 43)
        Me.txtFtpUser.Name = "txtFtpUser"
        Me.txtFtpUser.Size = New System.Drawing.Size(189, 20)
        Me.txtFtpUser.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.txtFtpUser, "Your FTP user name (login)")
        '
        'picReady
        '
        Me.picReady.BackColor = System.Drawing.Color.Black
        Me.picReady.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picReady.Location = New System.Drawing.Point(349, 134)
        Me.picReady.Name = "picReady"
        Me.picReady.Size = New System.Drawing.Size(80, 28)
        Me.picReady.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picReady.TabIndex = 130
        Me.picReady.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picReady, "Broadcast status")
        '
        'Label52
        '
        Me.Label52.Location = New System.Drawing.Point(132, 70)
        Me.Label52.Name = "Label52"
        Me.Label52.Size = New System.Drawing.Size(75, 16)
        Me.Label52.TabIndex = 10
        Me.Label52.Text = "Retry delay:"
        Me.Label52.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(241, 47)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Password:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkOptFtpRetryEnabled
        '
        Me.chkOptFtpRetryEnabled.BackColor = System.Drawing.SystemColors.Control
        Me.chkOptFtpRetryEnabled.Location = New System.Drawing.Point(116, 69)
        Me.chkOptFtpRetryEnabled.Name = "chkOptFtpRetryEnabled"
        Me.chkOptFtpRetryEnabled.Size = New System.Drawing.Size(16, 16)
        Me.chkOptFtpRetryEnabled.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.chkOptFtpRetryEnabled, "Check this box to view images while they are transmitted")
        Me.chkOptFtpRetryEnabled.UseVisualStyleBackColor = False
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(21, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 16)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "User:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label50
        '
        Me.Label50.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label50.Location = New System.Drawing.Point(17, 70)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(100, 16)
        Me.Label50.TabIndex = 8
        Me.Label50.Text = "Auto retry on error:"
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 23)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(39, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Host:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cboLiveAudio
        '
        Me.cboLiveAudio.BackColor = System.Drawing.Color.Beige
        Me.cboLiveAudio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLiveAudio.Location = New System.Drawing.Point(77, 11)
        Me.cboLiveAudio.Name = "cboLiveAudio"
        Me.cboLiveAudio.Size = New System.Drawing.Size(268, 21)
        Me.cboLiveAudio.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cboLiveAudio, "Input audio device for live broadcasting")
        '
        'Label47
        '
        Me.Label47.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label47.Location = New System.Drawing.Point(27, 14)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(50, 16)
        Me.Label47.TabIndex = 0
        Me.Label47.Text = "Device:"
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdReloadMp3
        '
        Me.cmdReloadMp3.BackColor = System.Drawing.Color.Beige
        Me.cmdReloadMp3.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdReloadMp3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdReloadMp3.Location = New System.Drawing.Point(353, 15)
        Me.cmdReloadMp3.Name = "cmdReloadMp3"
        Me.cmdReloadMp3.Size = New System.Drawing.Size(55, 22)
        Me.cmdReloadMp3.TabIndex = 3
        Me.cmdReloadMp3.Text = "Reload"
        Me.ToolTip1.SetToolTip(Me.cmdReloadMp3, "Reload audio files from the selected folder while brodcast is in progress")
        Me.cmdReloadMp3.UseVisualStyleBackColor = False
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label9.Location = New System.Drawing.Point(8, 15)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(68, 16)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "from Folder:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'txtMp3Folder
        '
        Me.txtMp3Folder.BackColor = System.Drawing.Color.Beige
        Me.txtMp3Folder.Location = New System.Drawing.Point(77, 15)
        Me.txtMp3Folder.Name = "txtMp3Folder"
        Me.txtMp3Folder.Size = New System.Drawing.Size(242, 20)
        Me.txtMp3Folder.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtMp3Folder, "Folder where your audio files are located")
        '
        'txtJpgFolder
        '
        Me.txtJpgFolder.BackColor = System.Drawing.Color.Beige
        Me.txtJpgFolder.Location = New System.Drawing.Point(77, 15)
        Me.txtJpgFolder.Name = "txtJpgFolder"
        Me.txtJpgFolder.Size = New System.Drawing.Size(242, 20)
        Me.txtJpgFolder.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.txtJpgFolder, "Folder where your images are located")
        '
        'cmdReloadJpg
        '
        Me.cmdReloadJpg.BackColor = System.Drawing.Color.Beige
        Me.cmdReloadJpg.ForeColor = System.Drawing.Color.MediumBlue
        Me.cmdReloadJpg.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.cmdReloadJpg.Location = New System.Drawing.Point(353, 15)
        Me.cmdReloadJpg.Name = "cmdReloadJpg"
        Me.cmdReloadJpg.Size = New System.Drawing.Size(55, 22)
        Me.cmdReloadJpg.TabIndex = 6
        Me.cmdReloadJpg.Text = "Reload"
        Me.ToolTip1.SetToolTip(Me.cmdReloadJpg, "Reload images from the selected folder while brodcast is in progress")
        Me.cmdReloadJpg.UseVisualStyleBackColor = False
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label7.Location = New System.Drawing.Point(8, 15)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(67, 16)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "from Folder:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'trkPlaybackLevel
        '
        Me.trkPlaybackLevel.AutoSize = False
        Me.trkPlaybackLevel.LargeChange = 10
        Me.trkPlaybackLevel.Location = New System.Drawing.Point(112, 43)
        Me.trkPlaybackLevel.Maximum = 100
        Me.trkPlaybackLevel.Name = "trkPlaybackLevel"
        Me.trkPlaybackLevel.Size = New System.Drawing.Size(156, 20)
        Me.trkPlaybackLevel.TabIndex = 7
        Me.trkPlaybackLevel.TickFrequency = 10
        Me.ToolTip1.SetToolTip(Me.trkPlaybackLevel, "Playback volume")
        '
        'chkRecurseJpg
        '
        Me.chkRecurseJpg.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecurseJpg.Location = New System.Drawing.Point(77, 40)
        Me.chkRecurseJpg.Name = "chkRecurseJpg"
        Me.chkRecurseJpg.Size = New System.Drawing.Size(16, 16)
        Me.chkRecurseJpg.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.chkRecurseJpg, "Check this box to broadcast images from the subfolders of the selected folder")
        Me.chkRecurseJpg.UseVisualStyleBackColor = False
        '
        'Label22
        '
        Me.Label22.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label22.Location = New System.Drawing.Point(12, 40)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(63, 16)
        Me.Label22.TabIndex = 7
        Me.Label22.Text = "Subfolders:"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkDisplayJpg
        '
        Me.chkDisplayJpg.BackColor = System.Drawing.SystemColors.Control
        Me.chkDisplayJpg.Location = New System.Drawing.Point(83, 143)
        Me.chkDisplayJpg.Name = "chkDisplayJpg"
        Me.chkDisplayJpg.Size = New System.Drawing.Size(16, 16)
        Me.chkDisplayJpg.TabIndex = 23
        Me.ToolTip1.SetToolTip(Me.chkDisplayJpg, "Check this box to preview images while they are transmitted")
        Me.chkDisplayJpg.UseVisualStyleBackColor = False
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(31, 143)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(52, 16)
        Me.Label6.TabIndex = 22
        Me.Label6.Text = "Preview:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'chkJpg
        '
        Me.chkJpg.BackColor = System.Drawing.SystemColors.Control
        Me.chkJpg.Location = New System.Drawing.Point(83, 19)
        Me.chkJpg.Name = "chkJpg"
        Me.chkJpg.Size = New System.Drawing.Size(16, 16)
        Me.chkJpg.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.chkJpg, "Check this box to broadcast images")
        Me.chkJpg.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label8.Location = New System.Drawing.Point(9, 20)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 16)
        Me.Label8.TabIndex = 0
        Me.Label8.Text = "Send images:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(106, 19)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(67, 16)
        Me.Label12.TabIndex = 19
        Me.Label12.Text = "Bandwidth:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(235, 39)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(48, 16)
        Me.Label18.TabIndex = 9
        Me.Label18.Text = "Timing:"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(129, 43)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(44, 16)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Height:"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(39, 43)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(44, 16)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "Width:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(215, 43)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(44, 16)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Quality:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'trkInputLevel
        '
        Me.trkInputLevel.AutoSize = False
        Me.trkInputLevel.LargeChange = 10
        Me.trkInputLevel.Location = New System.Drawing.Point(77, 38)
        Me.trkInputLevel.Maximum = 100
        Me.trkInputLevel.Name = "trkInputLevel"
        Me.trkInputLevel.Size = New System.Drawing.Size(140, 20)
        Me.trkInputLevel.TabIndex = 3
        Me.trkInputLevel.TickFrequency = 10
        Me.ToolTip1.SetToolTip(Me.trkInputLevel, "Live input level")
        '
        'chkRecurseMp3
        '
        Me.chkRecurseMp3.BackColor = System.Drawing.SystemColors.Control
        Me.chkRecurseMp3.Location = New System.Drawing.Point(77, 39)
        Me.chkRecurseMp3.Name = "chkRecurseMp3"
        Me.chkRecurseMp3.Size = New System.Drawing.Size(16, 16)
        Me.chkRecurseMp3.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.chkRecurseMp3, "Check this box to broadcast audio files from the subfolders of the selected folder" & _
                "")
        Me.chkRecurseMp3.UseVisualStyleBackColor = False
        '
        'Label23
        '
        Me.Label23.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label23.Location = New System.Drawing.Point(5, 39)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(72, 16)
        Me.Label23.TabIndex = 4
        Me.Label23.Text = "Subfolders:"
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label11.Location = New System.Drawing.Point(23, 43)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(57, 16)
        Me.Label11.TabIndex = 5
        Me.Label11.Text = "Playback:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(233, 39)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(52, 16)
        Me.Label15.TabIndex = 6
        Me.Label15.Text = "Timing:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(295, 15)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(64, 16)
        Me.Label19.TabIndex = 2
        Me.Label19.Text = "Bandwidth:"
        Me.Label19.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label10.Location = New System.Drawing.Point(6, 19)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(76, 16)
        Me.Label10.TabIndex = 0
        Me.Label10.Text = "Audio source:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lnkHome
        '
        Me.lnkHome.AutoSize = True
        Me.lnkHome.Cursor = System.Windows.Forms.Cursors.Hand
        Me.lnkHome.Location = New System.Drawing.Point(241, 399)
        Me.lnkHome.Name = "lnkHome"
        Me.lnkHome.Size = New System.Drawing.Size(195, 13)
        Me.lnkHome.TabIndex = 2
        Me.lnkHome.TabStop = True
        Me.lnkHome.Text = "http://www.northwind-streaming.example"
        Me.lnkHome.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.lnkHome, "Visit the Northwind-Streaming website")
        '
        'lblMp3Caption
        '
        Me.lblMp3Caption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMp3Caption.BackColor = System.Drawing.SystemColors.Control
        Me.lblMp3Caption.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblMp3Caption.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMp3Caption.Location = New System.Drawing.Point(5, 375)
        Me.lblMp3Caption.Name = "lblMp3Caption"
        Me.lblMp3Caption.Size = New System.Drawing.Size(429, 32)
        Me.lblMp3Caption.TabIndex = 13
        Me.lblMp3Caption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip1.SetToolTip(Me.lblMp3Caption, "Now Playing")
        '
        'ImageMeter
        '
        Me.ImageMeter.AnalogMeter = False
        Me.ImageMeter.BackColor = System.Drawing.Color.Black
        Me.ImageMeter.DialBackground = System.Drawing.Color.White
        Me.ImageMeter.DialTextNegative = System.Drawing.Color.Red
        Me.ImageMeter.DialTextPositive = System.Drawing.Color.Black
        Me.ImageMeter.DialTextZero = System.Drawing.Color.Gray
        Me.ImageMeter.Led1ColorOff = System.Drawing.Color.DimGray
        Me.ImageMeter.Led1ColorOn = System.Drawing.Color.Chartreuse
        Me.ImageMeter.Led1Count = 9
        Me.ImageMeter.Led2ColorOff = System.Drawing.Color.DimGray
        Me.ImageMeter.Led2ColorOn = System.Drawing.Color.Orange
        Me.ImageMeter.Led2Count = 1
        Me.ImageMeter.Led3ColorOff = System.Drawing.Color.DimGray
        Me.ImageMeter.Led3ColorOn = System.Drawing.Color.Red
        Me.ImageMeter.Led3Count = 1
        Me.ImageMeter.LedSize = New System.Drawing.Size(8, 20)
        Me.ImageMeter.LedSpace = 3
        Me.ImageMeter.Level = 0
        Me.ImageMeter.LevelMax = 110
        Me.ImageMeter.Location = New System.Drawing.Point(304, 11)
        Me.ImageMeter.MeterScale = KA.Audio.MeterScale.Lineair
        Me.ImageMeter.Name = "ImageMeter"
        Me.ImageMeter.NeedleColor = System.Drawing.Color.Black
        Me.ImageMeter.PeakHold = False
        Me.ImageMeter.Peakms = 1000
        Me.ImageMeter.PeakNeedleColor = System.Drawing.Color.Red
        Me.ImageMeter.ShowDialOnly = False
        Me.ImageMeter.ShowLedPeak = False
        Me.ImageMeter.ShowTextInDial = False
        Me.ImageMeter.Size = New System.Drawing.Size(124, 26)
        Me.ImageMeter.TabIndex = 0
        Me.ImageMeter.TextInDial = New String() {"-40", "-20", "-10", "-5", "0", "+6"}
        Me.ToolTip1.SetToolTip(Me.ImageMeter, "Image bandwidth usage")
        Me.ImageMeter.UseLedLight = False
        Me.ImageMeter.VerticalBar = False
        Me.ImageMeter.VuText = "VU"
        '
        'VuRight
        '
        Me.VuRight.AnalogMeter = True
        Me.VuRight.BackColor = System.Drawing.Color.Beige
        Me.VuRight.DialBackground = System.Drawing.Color.Beige
        Me.VuRight.DialTextNegative = System.Drawing.Color.Red
        Me.VuRight.DialTextPositive = System.Drawing.Color.Black
        Me.VuRight.DialTextZero = System.Drawing.Color.DarkGreen
        Me.VuRight.Led1ColorOff = System.Drawing.Color.Gray
        Me.VuRight.Led1ColorOn = System.Drawing.Color.Gray
        Me.VuRight.Led1Count = 5
        Me.VuRight.Led2ColorOff = System.Drawing.Color.Gray
        Me.VuRight.Led2ColorOn = System.Drawing.Color.Gray
        Me.VuRight.Led2Count = 5
        Me.VuRight.Led3ColorOff = System.Drawing.Color.Maroon
        Me.VuRight.Led3ColorOn = System.Drawing.Color.Red
        Me.VuRight.Led3Count = 1
        Me.VuRight.LedSize = New System.Drawing.Size(1, 10)
        Me.VuRight.LedSpace = 3
        Me.VuRight.Level = 0
        Me.VuRight.LevelMax = 65535
        Me.VuRight.Location = New System.Drawing.Point(208, 12)
        Me.VuRight.MeterScale = KA.Audio.MeterScale.Lineair
        Me.VuRight.Name = "VuRight"
        Me.VuRight.NeedleColor = System.Drawing.Color.Black
        Me.VuRight.PeakHold = False
        Me.VuRight.Peakms = 1000
        Me.VuRight.PeakNeedleColor = System.Drawing.Color.Black
        Me.VuRight.ShowDialOnly = True
        Me.VuRight.ShowLedPeak = False
        Me.VuRight.ShowTextInDial = False
        Me.VuRight.Size = New System.Drawing.Size(164, 131)
        Me.VuRight.TabIndex = 1
        Me.VuRight.TextInDial = New String() {"-40", "-20", "-10", "-5", "0", "+6"}
        Me.ToolTip1.SetToolTip(Me.VuRight, "Audio level, right channel")
        Me.VuRight.UseLedLight = False
        Me.VuRight.VerticalBar = False
        Me.VuRight.VuText = "R-dB"
        '
        'VuLeft
        '
        Me.VuLeft.AnalogMeter = True
        Me.VuLeft.BackColor = System.Drawing.Color.Beige
        Me.VuLeft.DialBackground = System.Drawing.Color.Beige
        Me.VuLeft.DialTextNegative = System.Drawing.Color.Red
        Me.VuLeft.DialTextPositive = System.Drawing.Color.Black
        Me.VuLeft.DialTextZero = System.Drawing.Color.DarkGreen
        Me.VuLeft.Led1ColorOff = System.Drawing.Color.Gray
        Me.VuLeft.Led1ColorOn = System.Drawing.Color.Gray
        Me.VuLeft.Led1Count = 5
        Me.VuLeft.Led2ColorOff = System.Drawing.Color.Gray
        Me.VuLeft.Led2ColorOn = System.Drawing.Color.Gray
        Me.VuLeft.Led2Count = 5
        Me.VuLeft.Led3ColorOff = System.Drawing.Color.Maroon
        Me.VuLeft.Led3ColorOn = System.Drawing.Color.Red
        Me.VuLeft.Led3Count = 1
        Me.VuLeft.LedSize = New System.Drawing.Size(1, 10)
        Me.VuLeft.LedSpace = 3
        Me.VuLeft.Level = 0
        Me.VuLeft.LevelMax = 65535
        Me.VuLeft.Location = New System.Drawing.Point(38, 12)
        Me.VuLeft.MeterScale = KA.Audio.MeterScale.Lineair
        Me.VuLeft.Name = "VuLeft"
        Me.VuLeft.NeedleColor = System.Drawing.Color.Black
        Me.VuLeft.PeakHold = False
        Me.VuLeft.Peakms = 1000
        Me.VuLeft.PeakNeedleColor = System.Drawing.Color.Black
        Me.VuLeft.ShowDialOnly = True
        Me.VuLeft.ShowLedPeak = False
        Me.VuLeft.ShowTextInDial = False
        Me.VuLeft.Size = New System.Drawing.Size(164, 131)
        Me.VuLeft.TabIndex = 0
        Me.VuLeft.TextInDial = New String() {"-40", "-20", "-10", "-5", "0", "+6"}
        Me.ToolTip1.SetToolTip(Me.VuLeft, "Audio level, left channel")
        Me.VuLeft.UseLedLight = False
        Me.VuLeft.VerticalBar = False
        Me.VuLeft.VuText = "L-dB"
        '
        'cboAudioSource
        '
        Me.cboAudioSource.BackColor = System.Drawing.Color.Beige
        Me.cboAudioSource.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAudioSource.Items.AddRange(New Object() {"Mute", "Live", "Files", "Tune"})
        Me.cboAudioSource.Location = New System.Drawing.Point(82, 16)
        Me.cboAudioSource.Name = "cboAudioSource"
        Me.cboAudioSource.Size = New System.Drawing.Size(89, 21)
        Me.cboAudioSource.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cboAudioSource, "Input audio device for live broadcasting")
        '
        'cmdPlayMp3
        '
        Me.cmdPlayMp3.BackColor = System.Drawing.Color.Beige
        Me.cmdPlayMp3.Image = CType(resources.GetObject("cmdPlayMp3.Image"), System.Drawing.Image)
        Me.cmdPlayMp3.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdPlayMp3.Location = New System.Drawing.Point(82, 43)
        Me.cmdPlayMp3.Name = "cmdPlayMp3"
        Me.cmdPlayMp3.Size = New System.Drawing.Size(24, 22)
        Me.cmdPlayMp3.TabIndex = 6
        Me.cmdPlayMp3.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdPlayMp3, "Enable/disable local playback of audio files")
        Me.cmdPlayMp3.UseVisualStyleBackColor = False
        '
        'cmdMp3Folder
        '
        Me.cmdMp3Folder.BackColor = System.Drawing.Color.Beige
        Me.cmdMp3Folder.Image = CType(resources.GetObject("cmdMp3Folder.Image"), System.Drawing.Image)
        Me.cmdMp3Folder.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdMp3Folder.Location = New System.Drawing.Point(323, 15)
        Me.cmdMp3Folder.Name = "cmdMp3Folder"
        Me.cmdMp3Folder.Size = New System.Drawing.Size(24, 22)
        Me.cmdMp3Folder.TabIndex = 2
        Me.cmdMp3Folder.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdMp3Folder, "Browse folders")
        Me.cmdMp3Folder.UseVisualStyleBackColor = False
        '
        'cmdJpgFolder
        '
        Me.cmdJpgFolder.BackColor = System.Drawing.Color.Beige
        Me.cmdJpgFolder.Image = CType(resources.GetObject("cmdJpgFolder.Image"), System.Drawing.Image)
        Me.cmdJpgFolder.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdJpgFolder.Location = New System.Drawing.Point(323, 15)
        Me.cmdJpgFolder.Name = "cmdJpgFolder"
        Me.cmdJpgFolder.Size = New System.Drawing.Size(24, 22)
        Me.cmdJpgFolder.TabIndex = 5
        Me.cmdJpgFolder.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdJpgFolder, "Browse folders")
        Me.cmdJpgFolder.UseVisualStyleBackColor = False
        '
        'txtAudioRecordFolder
        '
        Me.txtAudioRecordFolder.BackColor = System.Drawing.Color.Beige
        Me.txtAudioRecordFolder.Location = New System.Drawing.Point(77, 16)
        Me.txtAudioRecordFolder.Name = "txtAudioRecordFolder"
        Me.txtAudioRecordFolder.Size = New System.Drawing.Size(242, 20)
        Me.txtAudioRecordFolder.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtAudioRecordFolder, "Folder where your audio records will be saved")
        '
        'cmdAudioRecordFolder
        '
        Me.cmdAudioRecordFolder.BackColor = System.Drawing.Color.Beige
        Me.cmdAudioRecordFolder.Image = CType(resources.GetObject("cmdAudioRecordFolder.Image"), System.Drawing.Image)
        Me.cmdAudioRecordFolder.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdAudioRecordFolder.Location = New System.Drawing.Point(323, 16)
        Me.cmdAudioRecordFolder.Name = "cmdAudioRecordFolder"
        Me.cmdAudioRecordFolder.Size = New System.Drawing.Size(24, 22)
        Me.cmdAudioRecordFolder.TabIndex = 2
        Me.cmdAudioRecordFolder.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdAudioRecordFolder, "Browse folders")
        Me.cmdAudioRecordFolder.UseVisualStyleBackColor = False
        '
        'cmdAudioRecord
        '
        Me.cmdAudioRecord.BackColor = System.Drawing.Color.Beige
        Me.cmdAudioRecord.Image = My.Resources.Resources.RecordHS
        Me.cmdAudioRecord.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdAudioRecord.Location = New System.Drawing.Point(77, 42)
        Me.cmdAudioRecord.Name = "cmdAudioRecord"
        Me.cmdAudioRecord.Size = New System.Drawing.Size(24, 22)
        Me.cmdAudioRecord.TabIndex = 4
        Me.cmdAudioRecord.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdAudioRecord, "Audio record control")
        Me.cmdAudioRecord.UseVisualStyleBackColor = False
        '
        'timRefreshUI
        '
        Me.timRefreshUI.Interval = 10000
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFile, Me.mnuCommand, Me.mnuHelp})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(896, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'mnuFile
        '
        Me.mnuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuFileOpen, Me.mnuFileSave, Me.mnuFileSaveAs, Me.mnuFileExit})
        Me.mnuFile.Name = "mnuFile"
        Me.mnuFile.Size = New System.Drawing.Size(35, 20)
        Me.mnuFile.Text = "&File"
        '
        'mnuFileOpen
        '
        Me.mnuFileOpen.Name = "mnuFileOpen"
        Me.mnuFileOpen.Size = New System.Drawing.Size(177, 22)
        Me.mnuFileOpen.Text = "&Open settings..."
        '
        'mnuFileSave
        '
        Me.mnuFileSave.Name = "mnuFileSave"
        Me.mnuFileSave.Size = New System.Drawing.Size(177, 22)
        Me.mnuFileSave.Text = "&Save settings"
        '
        'mnuFileSaveAs
        '
        Me.mnuFileSaveAs.Name = "mnuFileSaveAs"
        Me.mnuFileSaveAs.Size = New System.Drawing.Size(177, 22)
        Me.mnuFileSaveAs.Text = "Save settings &As..."
        '
        'mnuFileExit
        '
        Me.mnuFileExit.Name = "mnuFileExit"
        Me.mnuFileExit.Size = New System.Drawing.Size(177, 22)
        Me.mnuFileExit.Text = "&Exit"
        '
        'mnuCommand
        '
        Me.mnuCommand.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuCommandStart, Me.mnuCommandStop, Me.mnuCommandSrvManagement})
        Me.mnuCommand.Name = "mnuCommand"
        Me.mnuCommand.Size = New System.Drawing.Size(66, 20)
        Me.mnuCommand.Text = "&Command"
        '
        'mnuCommandStart
        '
        Me.mnuCommandStart.Name = "mnuCommandStart"
        Me.mnuCommandStart.Size = New System.Drawing.Size(194, 22)
        Me.mnuCommandStart.Text = "&Start"
        '
        'mnuCommandStop
        '
        Me.mnuCommandStop.Name = "mnuCommandStop"
        Me.mnuCommandStop.Size = New System.Drawing.Size(194, 22)
        Me.mnuCommandStop.Text = "S&top"
        '
        'mnuCommandSrvManagement
        '
        Me.mnuCommandSrvManagement.Name = "mnuCommandSrvManagement"
        Me.mnuCommandSrvManagement.Size = New System.Drawing.Size(194, 22)
        Me.mnuCommandSrvManagement.Text = "&Server Management..."
        '
        'mnuHelp
        '
        Me.mnuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuHelpAbout, Me.mnuHelpWebHelp, Me.mnuHelpWebFAQ})
        Me.mnuHelp.Name = "mnuHelp"
        Me.mnuHelp.Size = New System.Drawing.Size(40, 20)
        Me.mnuHelp.Text = "&Help"
        '
        'mnuHelpAbout
        '
        Me.mnuHelpAbout.Name = "mnuHelpAbout"
        Me.mnuHelpAbout.Size = New System.Drawing.Size(177, 22)
        Me.mnuHelpAbout.Text = "About BS-Server..."
        '
        'mnuHelpWebHelp
        '
        Me.mnuHelpWebHelp.Name = "mnuHelpWebHelp"
        Me.mnuHelpWebHelp.Size = New System.Drawing.Size(177, 22)
        Me.mnuHelpWebHelp.Text = "Web Help..."
        '
        'mnuHelpWebFAQ
        '
        Me.mnuHelpWebFAQ.Name = "mnuHelpWebFAQ"
        Me.mnuHelpWebFAQ.Size = New System.Drawing.Size(177, 22)
        Me.mnuHelpWebFAQ.Text = "Web FAQ..."
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmdOpenSettings, Me.cmdSaveSettings, Me.ToolStripSeparator3, Me.cboPreset, Me.ToolStripSeparator4, Me.cmdStartStream, Me.cmdStopStream})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(896, 25)
        Me.ToolStrip1.TabIndex = 1
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'cmdOpenSettings
        '
        Me.cmdOpenSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdOpenSettings.Image = CType(resources.GetObject("cmdOpenSettings.Image"), System.Drawing.Image)
        Me.cmdOpenSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdOpenSettings.Name = "cmdOpenSettings"
        Me.cmdOpenSettings.Size = New System.Drawing.Size(23, 22)
        Me.cmdOpenSettings.ToolTipText = "Open settings..."
        '
        'cmdSaveSettings
        '
        Me.cmdSaveSettings.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdSaveSettings.Image = CType(resources.GetObject("cmdSaveSettings.Image"), System.Drawing.Image)
        Me.cmdSaveSettings.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdSaveSettings.Name = "cmdSaveSettings"
        Me.cmdSaveSettings.Size = New System.Drawing.Size(23, 22)
        Me.cmdSaveSettings.ToolTipText = "Save settings..."
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'cboPreset
        '
        Me.cboPreset.BackColor = System.Drawing.Color.Beige
        Me.cboPreset.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboPreset.Name = "cboPreset"
        Me.cboPreset.Size = New System.Drawing.Size(200, 25)
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 25)
        '
        'cmdStartStream
        '
        Me.cmdStartStream.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdStartStream.Image = CType(resources.GetObject("cmdStartStream.Image"), System.Drawing.Image)
        Me.cmdStartStream.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStartStream.Name = "cmdStartStream"
        Me.cmdStartStream.Size = New System.Drawing.Size(23, 22)
        Me.cmdStartStream.ToolTipText = "Start broadcasting"
        '
        'cmdStopStream
        '
        Me.cmdStopStream.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.cmdStopStream.Image = CType(resources.GetObject("cmdStopStream.Image"), System.Drawing.Image)
        Me.cmdStopStream.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.cmdStopStream.Name = "cmdStopStream"
        Me.cmdStopStream.Size = New System.Drawing.Size(23, 22)
        Me.cmdStopStream.ToolTipText = "Stop broadcasting"
        '
        'lblJpgCaption
        '
        Me.lblJpgCaption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblJpgCaption.BackColor = System.Drawing.SystemColors.Control
        Me.lblJpgCaption.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblJpgCaption.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblJpgCaption.Location = New System.Drawing.Point(10, 375)
        Me.lblJpgCaption.Name = "lblJpgCaption"
        Me.lblJpgCaption.Size = New System.Drawing.Size(424, 17)
        Me.lblJpgCaption.TabIndex = 25
        '
        'grpImage
        '
        Me.grpImage.Controls.Add(Me.ImageMeter)
        Me.grpImage.Controls.Add(Me.grpImgSrcFiles)
        Me.grpImage.Controls.Add(Me.Label26)
        Me.grpImage.Controls.Add(Me.chkJpg)
        Me.grpImage.Controls.Add(Me.lnkHome)
        Me.grpImage.Controls.Add(Me.Label5)
        Me.grpImage.Controls.Add(Me.Label16)
        Me.grpImage.Controls.Add(Me.Label17)
        Me.grpImage.Controls.Add(Me.txtJpgQuality)
        Me.grpImage.Controls.Add(Me.txtJpgWidth)
        Me.grpImage.Controls.Add(Me.txtJpgHeight)
        Me.grpImage.Controls.Add(Me.lblJpgCaption)
        Me.grpImage.Controls.Add(Me.Label8)
        Me.grpImage.Controls.Add(Me.Label6)
        Me.grpImage.Controls.Add(Me.chkDisplayJpg)
        Me.grpImage.Controls.Add(Me.txtJpgSpeed)
        Me.grpImage.Controls.Add(Me.picGenImage)
        Me.grpImage.Controls.Add(Me.Label12)
        Me.grpImage.Location = New System.Drawing.Point(454, 231)
        Me.grpImage.Name = "grpImage"
        Me.grpImage.Size = New System.Drawing.Size(442, 418)
        Me.grpImage.TabIndex = 4
        Me.grpImage.TabStop = False
        Me.grpImage.Text = "Image Settings"
        '
        'grpImgSrcFiles
        '
        Me.grpImgSrcFiles.Controls.Add(Me.txtJpgFolder)
        Me.grpImgSrcFiles.Controls.Add(Me.Label7)
        Me.grpImgSrcFiles.Controls.Add(Me.cmdJpgFolder)
        Me.grpImgSrcFiles.Controls.Add(Me.cmdReloadJpg)
        Me.grpImgSrcFiles.Controls.Add(Me.Label22)
        Me.grpImgSrcFiles.Controls.Add(Me.chkRecurseJpg)
        Me.grpImgSrcFiles.Controls.Add(Me.txtJpgTiming)
        Me.grpImgSrcFiles.Controls.Add(Me.Label18)
        Me.grpImgSrcFiles.Location = New System.Drawing.Point(6, 68)
        Me.grpImgSrcFiles.Name = "grpImgSrcFiles"
        Me.grpImgSrcFiles.Size = New System.Drawing.Size(428, 62)
        Me.grpImgSrcFiles.TabIndex = 101
        Me.grpImgSrcFiles.TabStop = False
        Me.grpImgSrcFiles.Text = "Files"
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(219, 19)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(37, 16)
        Me.Label26.TabIndex = 100
        Me.Label26.Text = "Kb/s"
        '
        'picGenImage
        '
        Me.picGenImage.BackColor = System.Drawing.SystemColors.Control
        Me.picGenImage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picGenImage.Location = New System.Drawing.Point(109, 143)
        Me.picGenImage.Name = "picGenImage"
        Me.picGenImage.Size = New System.Drawing.Size(296, 222)
        Me.picGenImage.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picGenImage.TabIndex = 99
        Me.picGenImage.TabStop = False
        '
        'grpAudio
        '
        Me.grpAudio.Controls.Add(Me.grpAudioRecord)
        Me.grpAudio.Controls.Add(Me.Label13)
        Me.grpAudio.Controls.Add(Me.txtPlaybackLevel)
        Me.grpAudio.Controls.Add(Me.grpAudioLevels)
        Me.grpAudio.Controls.Add(Me.Label11)
        Me.grpAudio.Controls.Add(Me.txtMp3SamplingRate)
        Me.grpAudio.Controls.Add(Me.grpAudioSrcLive)
        Me.grpAudio.Controls.Add(Me.txtMp3Bitrate)
        Me.grpAudio.Controls.Add(Me.cmdPlayMp3)
        Me.grpAudio.Controls.Add(Me.grpAudioSrcFiles)
        Me.grpAudio.Controls.Add(Me.trkPlaybackLevel)
        Me.grpAudio.Controls.Add(Me.txtMp3Speed)
        Me.grpAudio.Controls.Add(Me.cboAudioSource)
        Me.grpAudio.Controls.Add(Me.Label19)
        Me.grpAudio.Controls.Add(Me.Label10)
        Me.grpAudio.Controls.Add(Me.lblMp3Caption)
        Me.grpAudio.Location = New System.Drawing.Point(0, 231)
        Me.grpAudio.Name = "grpAudio"
        Me.grpAudio.Size = New System.Drawing.Size(442, 418)
        Me.grpAudio.TabIndex = 3
        Me.grpAudio.TabStop = False
        Me.grpAudio.Text = "Audio Settings"
        '
        'grpAudioRecord
        '
        Me.grpAudioRecord.Controls.Add(Me.Label24)
        Me.grpAudioRecord.Controls.Add(Me.txtAudioRecordFolder)
        Me.grpAudioRecord.Controls.Add(Me.cmdAudioRecordFolder)
        Me.grpAudioRecord.Controls.Add(Me.clockAudioRecord)
        Me.grpAudioRecord.Controls.Add(Me.Label25)
        Me.grpAudioRecord.Controls.Add(Me.cmdAudioRecord)
        Me.grpAudioRecord.Controls.Add(Me.Label14)
        Me.grpAudioRecord.Location = New System.Drawing.Point(5, 196)
        Me.grpAudioRecord.Name = "grpAudioRecord"
        Me.grpAudioRecord.Size = New System.Drawing.Size(428, 73)
        Me.grpAudioRecord.TabIndex = 11
        Me.grpAudioRecord.TabStop = False
        Me.grpAudioRecord.Text = "Record"
        '
        'Label24
        '
        Me.Label24.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label24.Location = New System.Drawing.Point(166, 47)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(68, 16)
        Me.Label24.TabIndex = 5
        Me.Label24.Text = "Record time:"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label25
        '
        Me.Label25.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label25.Location = New System.Drawing.Point(8, 16)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(68, 16)
        Me.Label25.TabIndex = 0
        Me.Label25.Text = "to Folder:"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label14
        '
        Me.Label14.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label14.Location = New System.Drawing.Point(7, 47)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(68, 16)
        Me.Label14.TabIndex = 3
        Me.Label14.Text = "Start/Stop:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(394, 15)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(37, 16)
        Me.Label13.TabIndex = 4
        Me.Label13.Text = "Kb/s"
        '
        'grpAudioLevels
        '
        Me.grpAudioLevels.Controls.Add(Me.VuRight)
        Me.grpAudioLevels.Controls.Add(Me.VuLeft)
        Me.grpAudioLevels.Location = New System.Drawing.Point(5, 269)
        Me.grpAudioLevels.Name = "grpAudioLevels"
        Me.grpAudioLevels.Size = New System.Drawing.Size(428, 103)
        Me.grpAudioLevels.TabIndex = 12
        Me.grpAudioLevels.TabStop = False
        Me.grpAudioLevels.Text = "Levels"
        '
        'grpAudioSrcLive
        '
        Me.grpAudioSrcLive.Controls.Add(Me.txtInputLevel)
        Me.grpAudioSrcLive.Controls.Add(Me.cboLiveAudio)
        Me.grpAudioSrcLive.Controls.Add(Me.Label47)
        Me.grpAudioSrcLive.Controls.Add(Me.Label20)
        Me.grpAudioSrcLive.Controls.Add(Me.trkInputLevel)
        Me.grpAudioSrcLive.Location = New System.Drawing.Point(5, 132)
        Me.grpAudioSrcLive.Name = "grpAudioSrcLive"
        Me.grpAudioSrcLive.Size = New System.Drawing.Size(428, 64)
        Me.grpAudioSrcLive.TabIndex = 10
        Me.grpAudioSrcLive.TabStop = False
        Me.grpAudioSrcLive.Text = "Live"
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Label20.Location = New System.Drawing.Point(12, 38)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(65, 16)
        Me.Label20.TabIndex = 2
        Me.Label20.Text = "Input level:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'grpAudioSrcFiles
        '
        Me.grpAudioSrcFiles.Controls.Add(Me.txtMp3Folder)
        Me.grpAudioSrcFiles.Controls.Add(Me.chkRecurseMp3)
        Me.grpAudioSrcFiles.Controls.Add(Me.txtMp3Timing)
        Me.grpAudioSrcFiles.Controls.Add(Me.Label23)
        Me.grpAudioSrcFiles.Controls.Add(Me.Label15)
        Me.grpAudioSrcFiles.Controls.Add(Me.cmdMp3Folder)
        Me.grpAudioSrcFiles.Controls.Add(Me.Label9)
        Me.grpAudioSrcFiles.Controls.Add(Me.cmdReloadMp3)
        Me.grpAudioSrcFiles.Location = New System.Drawing.Point(5, 68)
        Me.grpAudioSrcFiles.Name = "grpAudioSrcFiles"
        Me.grpAudioSrcFiles.Size = New System.Drawing.Size(428, 62)
        Me.grpAudioSrcFiles.TabIndex = 9
        Me.grpAudioSrcFiles.TabStop = False
        Me.grpAudioSrcFiles.Text = "Files"
        '
        'timClocks
        '
        Me.timClocks.Interval = 1000
        '
        'txtFtpDir
        '
        Me.txtFtpDir.BackColor = System.Drawing.Color.Beige
        Me.txtFtpDir.Location = New System.Drawing.Point(241, 19)
        Me.txtFtpDir.Name = "txtFtpDir"
        Me.txtFtpDir.Size = New System.Drawing.Size(180, 20)
        Me.txtFtpDir.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.txtFtpDir, "Target directory in your FTP server")
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(177, 23)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(62, 16)
        Me.Label27.TabIndex = 2
        Me.Label27.Text = "Directory:"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'TxtFtpHost
        '
        Me.TxtFtpHost.BackColor = System.Drawing.Color.Beige
        Me.TxtFtpHost.Location = New System.Drawing.Point(53, 19)
        Me.TxtFtpHost.Name = "TxtFtpHost"
        Me.TxtFtpHost.Size = New System.Drawing.Size(126, 20)
        Me.TxtFtpHost.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.TxtFtpHost, "Name of your FTP server")
        '
        'clockAudioRecord
        '
        Me.clockAudioRecord.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.clockAudioRecord.Location = New System.Drawing.Point(236, 41)
        Me.clockAudioRecord.Name = "clockAudioRecord"
        Me.clockAudioRecord.Size = New System.Drawing.Size(110, 27)
        Me.clockAudioRecord.TabIndex = 6
        '
        'txtPlaybackLevel
        '
        Me.txtPlaybackLevel.BackColor = System.Drawing.Color.Beige
        Me.txtPlaybackLevel.Decimals = 3
        Me.txtPlaybackLevel.Hexadecimal = False
        Me.txtPlaybackLevel.Location = New System.Drawing.Point(265, 43)
        Me.txtPlaybackLevel.MaxLength = 5
        Me.txtPlaybackLevel.MaxValue = 100.0!
        Me.txtPlaybackLevel.MaxValueEnabled = True
        Me.txtPlaybackLevel.MinValue = 0.0!
        Me.txtPlaybackLevel.MinValueEnabled = True
        Me.txtPlaybackLevel.Name = "txtPlaybackLevel"
        Me.txtPlaybackLevel.ReadOnly = True
        Me.txtPlaybackLevel.Size = New System.Drawing.Size(25, 20)
        Me.txtPlaybackLevel.TabIndex = 8
        Me.ToolTip1.SetToolTip(Me.txtPlaybackLevel, "Time to wait between audio records (seconds)")
        '
        'txtMp3SamplingRate
        '
        Me.txtMp3SamplingRate.BackColor = System.Drawing.Color.Beige
        Me.txtMp3SamplingRate.Decimals = 0
        Me.txtMp3SamplingRate.Hexadecimal = False
        Me.txtMp3SamplingRate.Location = New System.Drawing.Point(321, 38)
        Me.txtMp3SamplingRate.MaxLength = 6
        Me.txtMp3SamplingRate.MaxValue = 44100.0!
        Me.txtMp3SamplingRate.MaxValueEnabled = True
        Me.txtMp3SamplingRate.MinValue = 11025.0!
        Me.txtMp3SamplingRate.MinValueEnabled = True
        Me.txtMp3SamplingRate.Name = "txtMp3SamplingRate"
        Me.txtMp3SamplingRate.Size = New System.Drawing.Size(35, 20)
        Me.txtMp3SamplingRate.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.txtMp3SamplingRate, "Sampling rate of the audio broadcast (Hz)")
        Me.txtMp3SamplingRate.Visible = False
        '
        'txtInputLevel
        '
        Me.txtInputLevel.BackColor = System.Drawing.Color.Beige
        Me.txtInputLevel.Decimals = 3
        Me.txtInputLevel.Hexadecimal = False
        Me.txtInputLevel.Location = New System.Drawing.Point(216, 38)
        Me.txtInputLevel.MaxLength = 5
        Me.txtInputLevel.MaxValue = 100.0!
        Me.txtInputLevel.MaxValueEnabled = True
        Me.txtInputLevel.MinValue = 0.0!
        Me.txtInputLevel.MinValueEnabled = True
        Me.txtInputLevel.Name = "txtInputLevel"
        Me.txtInputLevel.ReadOnly = True
        Me.txtInputLevel.Size = New System.Drawing.Size(25, 20)
        Me.txtInputLevel.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.txtInputLevel, "Time to wait between audio records (seconds)")
        '
        'txtMp3Bitrate
        '
        Me.txtMp3Bitrate.BackColor = System.Drawing.Color.Beige
        Me.txtMp3Bitrate.Decimals = 0
        Me.txtMp3Bitrate.Hexadecimal = False
        Me.txtMp3Bitrate.Location = New System.Drawing.Point(357, 38)
        Me.txtMp3Bitrate.MaxLength = 6
        Me.txtMp3Bitrate.MaxValue = 0.0!
        Me.txtMp3Bitrate.MaxValueEnabled = False
        Me.txtMp3Bitrate.MinValue = 0.0!
        Me.txtMp3Bitrate.MinValueEnabled = True
        Me.txtMp3Bitrate.Name = "txtMp3Bitrate"
        Me.txtMp3Bitrate.Size = New System.Drawing.Size(36, 20)
        Me.txtMp3Bitrate.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.txtMp3Bitrate, "Bitrate of the compressed audio data (b/s)")
        Me.txtMp3Bitrate.Visible = False
        '
        'txtMp3Timing
        '
        Me.txtMp3Timing.BackColor = System.Drawing.Color.Beige
        Me.txtMp3Timing.Decimals = 3
        Me.txtMp3Timing.Hexadecimal = False
        Me.txtMp3Timing.Location = New System.Drawing.Point(283, 38)
        Me.txtMp3Timing.MaxLength = 5
        Me.txtMp3Timing.MaxValue = 0.0!
        Me.txtMp3Timing.MaxValueEnabled = False
        Me.txtMp3Timing.MinValue = 0.0!
        Me.txtMp3Timing.MinValueEnabled = False
        Me.txtMp3Timing.Name = "txtMp3Timing"
        Me.txtMp3Timing.Size = New System.Drawing.Size(36, 20)
        Me.txtMp3Timing.TabIndex = 7
        Me.ToolTip1.SetToolTip(Me.txtMp3Timing, "Time to wait between audio files (seconds)")
        '
        'txtMp3Speed
        '
        Me.txtMp3Speed.BackColor = System.Drawing.Color.Beige
        Me.txtMp3Speed.Decimals = 0
        Me.txtMp3Speed.Hexadecimal = False
        Me.txtMp3Speed.Location = New System.Drawing.Point(357, 12)
        Me.txtMp3Speed.MaxLength = 5
        Me.txtMp3Speed.MaxValue = 192.0!
        Me.txtMp3Speed.MaxValueEnabled = True
        Me.txtMp3Speed.MinValue = 18.0!
        Me.txtMp3Speed.MinValueEnabled = True
        Me.txtMp3Speed.Name = "txtMp3Speed"
        Me.txtMp3Speed.Size = New System.Drawing.Size(36, 20)
        Me.txtMp3Speed.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.txtMp3Speed, "Bandwidth allocated to the audio broadcasting (Kb/s)")
        '
        'txtJpgTiming
        '
        Me.txtJpgTiming.BackColor = System.Drawing.Color.Beige
        Me.txtJpgTiming.Decimals = 3
        Me.txtJpgTiming.Hexadecimal = False
        Me.txtJpgTiming.Location = New System.Drawing.Point(283, 38)
        Me.txtJpgTiming.MaxLength = 5
        Me.txtJpgTiming.MaxValue = 3600.0!
        Me.txtJpgTiming.MaxValueEnabled = True
        Me.txtJpgTiming.MinValue = 0.0!
        Me.txtJpgTiming.MinValueEnabled = True
        Me.txtJpgTiming.Name = "txtJpgTiming"
        Me.txtJpgTiming.Size = New System.Drawing.Size(36, 20)
        Me.txtJpgTiming.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.txtJpgTiming, "Time to wait after each image (seconds)")
        '
        'txtJpgQuality
        '
        Me.txtJpgQuality.BackColor = System.Drawing.Color.Beige
        Me.txtJpgQuality.Decimals = 0
        Me.txtJpgQuality.Hexadecimal = False
        Me.txtJpgQuality.Location = New System.Drawing.Point(259, 40)
        Me.txtJpgQuality.MaxLength = 5
        Me.txtJpgQuality.MaxValue = 100.0!
        Me.txtJpgQuality.MaxValueEnabled = True
        Me.txtJpgQuality.MinValue = 1.0!
        Me.txtJpgQuality.MinValueEnabled = True
        Me.txtJpgQuality.Name = "txtJpgQuality"
        Me.txtJpgQuality.Size = New System.Drawing.Size(36, 20)
        Me.txtJpgQuality.TabIndex = 12
        Me.ToolTip1.SetToolTip(Me.txtJpgQuality, "Image quality (1-100)")
        '
        'txtJpgWidth
        '
        Me.txtJpgWidth.BackColor = System.Drawing.Color.Beige
        Me.txtJpgWidth.Decimals = 0
        Me.txtJpgWidth.Hexadecimal = False
        Me.txtJpgWidth.Location = New System.Drawing.Point(83, 40)
        Me.txtJpgWidth.MaxLength = 5
        Me.txtJpgWidth.MaxValue = 9999.0!
        Me.txtJpgWidth.MaxValueEnabled = True
        Me.txtJpgWidth.MinValue = 64.0!
        Me.txtJpgWidth.MinValueEnabled = True
        Me.txtJpgWidth.Name = "txtJpgWidth"
        Me.txtJpgWidth.Size = New System.Drawing.Size(36, 20)
        Me.txtJpgWidth.TabIndex = 15
        Me.ToolTip1.SetToolTip(Me.txtJpgWidth, "Maximum image width (pixels)")
        '
        'txtJpgHeight
        '
        Me.txtJpgHeight.BackColor = System.Drawing.Color.Beige
        Me.txtJpgHeight.Decimals = 0
        Me.txtJpgHeight.Hexadecimal = False
        Me.txtJpgHeight.Location = New System.Drawing.Point(173, 40)
        Me.txtJpgHeight.MaxLength = 5
        Me.txtJpgHeight.MaxValue = 9999.0!
        Me.txtJpgHeight.MaxValueEnabled = True
        Me.txtJpgHeight.MinValue = 64.0!
        Me.txtJpgHeight.MinValueEnabled = True
        Me.txtJpgHeight.Name = "txtJpgHeight"
        Me.txtJpgHeight.Size = New System.Drawing.Size(36, 20)
        Me.txtJpgHeight.TabIndex = 17
        Me.ToolTip1.SetToolTip(Me.txtJpgHeight, "Maximum image height (pixels)")
        '
        'txtJpgSpeed
        '
        Me.txtJpgSpeed.BackColor = System.Drawing.Color.Beige
        Me.txtJpgSpeed.Decimals = 0
        Me.txtJpgSpeed.Hexadecimal = False
        Me.txtJpgSpeed.Location = New System.Drawing.Point(173, 16)
        Me.txtJpgSpeed.MaxLength = 5
        Me.txtJpgSpeed.MaxValue = 9999.0!
        Me.txtJpgSpeed.MaxValueEnabled = True
        Me.txtJpgSpeed.MinValue = 1.0!
        Me.txtJpgSpeed.MinValueEnabled = True
        Me.txtJpgSpeed.Name = "txtJpgSpeed"
        Me.txtJpgSpeed.Size = New System.Drawing.Size(36, 20)
        Me.txtJpgSpeed.TabIndex = 20
        Me.ToolTip1.SetToolTip(Me.txtJpgSpeed, "Bandwidth allocated to the image stream (Kb/s)")
        '
        'ClockTimer
        '
        Me.ClockTimer.Location = New System.Drawing.Point(6, 14)
        Me.ClockTimer.Name = "ClockTimer"
        Me.ClockTimer.Size = New System.Drawing.Size(110, 23)
        Me.ClockTimer.TabIndex = 0
        '
        'ClockXmit
        '
        Me.ClockXmit.Location = New System.Drawing.Point(6, 14)
        Me.ClockXmit.Name = "ClockXmit"
        Me.ClockXmit.Size = New System.Drawing.Size(110, 23)
        Me.ClockXmit.TabIndex = 0
        '
        'ClockLocal
        '
        Me.ClockLocal.Location = New System.Drawing.Point(6, 14)
        Me.ClockLocal.Name = "ClockLocal"
        Me.ClockLocal.Size = New System.Drawing.Size(110, 23)
        Me.ClockLocal.TabIndex = 0
        '
        'txtOptFtpRetryDelay
        '
        Me.txtOptFtpRetryDelay.BackColor = System.Drawing.Color.Beige
        Me.txtOptFtpRetryDelay.Decimals = 0
        Me.txtOptFtpRetryDelay.Hexadecimal = False
        Me.txtOptFtpRetryDelay.Location = New System.Drawing.Point(206, 69)
        Me.txtOptFtpRetryDelay.MaxLength = 3
        Me.txtOptFtpRetryDelay.MaxValue = 64.0!
        Me.txtOptFtpRetryDelay.MaxValueEnabled = False
        Me.txtOptFtpRetryDelay.MinValue = 1.0!
        Me.txtOptFtpRetryDelay.MinValueEnabled = True
        Me.txtOptFtpRetryDelay.Name = "txtOptFtpRetryDelay"
        Me.txtOptFtpRetryDelay.Size = New System.Drawing.Size(36, 20)
        Me.txtOptFtpRetryDelay.TabIndex = 11
        Me.ToolTip1.SetToolTip(Me.txtOptFtpRetryDelay, "Delay between connection retries")
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(896, 649)
        Me.Controls.Add(Me.grpAudio)
        Me.Controls.Add(Me.grpImage)
        Me.Controls.Add(Me.grpOptConnect)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip1
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(904, 676)
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "frmMain"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.grpOptConnect.ResumeLayout(False)
        Me.grpOptConnect.PerformLayout()
        Me.grpTimer.ResumeLayout(False)
        Me.grpXmitTime.ResumeLayout(False)
        Me.grpLocalTime.ResumeLayout(False)
        CType(Me.picBandwidthAlert, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picOnline, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picReady, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkPlaybackLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkInputLevel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.grpImage.ResumeLayout(False)
        Me.grpImage.PerformLayout()
        Me.grpImgSrcFiles.ResumeLayout(False)
        Me.grpImgSrcFiles.PerformLayout()
        CType(Me.picGenImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpAudio.ResumeLayout(False)
        Me.grpAudio.PerformLayout()
        Me.grpAudioRecord.ResumeLayout(False)
        Me.grpAudioRecord.PerformLayout()
        Me.grpAudioLevels.ResumeLayout(False)
        Me.grpAudioSrcLive.ResumeLayout(False)
        Me.grpAudioSrcLive.PerformLayout()
        Me.grpAudioSrcFiles.ResumeLayout(False)
        Me.grpAudioSrcFiles.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
