<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.txtUrl = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmdStop = New System.Windows.Forms.Button
        Me.cmdStart = New System.Windows.Forms.Button
        Me.timDebug = New System.Windows.Forms.Timer(Me.components)
        Me.cmdScale100 = New System.Windows.Forms.Button
        Me.grpDisplay = New System.Windows.Forms.GroupBox
        Me.proConnecting = New GarveNex.CProgress
        Me.lblTitle = New System.Windows.Forms.Label
        Me.picDisplay = New System.Windows.Forms.PictureBox
        Me.lblCaption = New System.Windows.Forms.Label
        Me.cmdScale050 = New System.Windows.Forms.Button
        Me.cmdScale200 = New System.Windows.Forms.Button
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.sbpAverageSpeed = New System.Windows.Forms.StatusBarPanel
        Me.sbpTotalTransfered = New System.Windows.Forms.StatusBarPanel
        Me.sbpMessage = New System.Windows.Forms.StatusBarPanel
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabGeneral = New System.Windows.Forms.TabPage
        Me.picLogoPlayer = New System.Windows.Forms.PictureBox
        Me.cmdScale150 = New System.Windows.Forms.Button
        Me.cmdFavorites = New System.Windows.Forms.Button
        Me.lnkHome = New System.Windows.Forms.LinkLabel
        Me.picProtected = New System.Windows.Forms.PictureBox
        Me.trkVolume = New System.Windows.Forms.TrackBar
        Me.cmdMute = New System.Windows.Forms.Button
        Me.TabFavorites = New System.Windows.Forms.TabPage
        Me.cmdFavDelNode = New System.Windows.Forms.Button
        Me.cmdFavNewNode = New System.Windows.Forms.Button
        Me.cmdFavNewFolder = New System.Windows.Forms.Button
        Me.treeFavorites = New GarveNex.CFavTree
        Me.ImageList16Favorites = New System.Windows.Forms.ImageList(Me.components)
        Me.tabSecurity = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.picSecurityProtected = New System.Windows.Forms.PictureBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.cmdSecurityClear = New System.Windows.Forms.Button
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtSessionKey = New System.Windows.Forms.TextBox
        Me.txtHttpPassword = New System.Windows.Forms.TextBox
        Me.txtHttpUser = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.tabStatus = New System.Windows.Forms.TabPage
        Me.grpStatusProperties = New System.Windows.Forms.GroupBox
        Me.lblStatusAudioSampling = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.lblStatusAudioBandwidth = New System.Windows.Forms.Label
        Me.Label18 = New System.Windows.Forms.Label
        Me.lblStatusAudioStatus = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.lblStatusImgQuality = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.lblStatusImgSize = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.lblStatusImgBandwidth = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.lblStatusImgStatus = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.lstStatus = New System.Windows.Forms.ListBox
        Me.tabAbout = New System.Windows.Forms.TabPage
        Me.picLogoPlayerH = New System.Windows.Forms.PictureBox
        Me.Label54 = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.txtAboutInstallationCode = New System.Windows.Forms.TextBox
        Me.lnkAboutHome = New System.Windows.Forms.LinkLabel
        Me.Label36 = New System.Windows.Forms.Label
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblDescription = New System.Windows.Forms.Label
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.timAnimateUI = New System.Windows.Forms.Timer(Me.components)
        Me.grpDisplay.SuspendLayout()
        CType(Me.picDisplay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpAverageSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpTotalTransfered, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.sbpMessage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.tabGeneral.SuspendLayout()
        CType(Me.picLogoPlayer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picProtected, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkVolume, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabFavorites.SuspendLayout()
        Me.tabSecurity.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.picSecurityProtected, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabStatus.SuspendLayout()
        Me.grpStatusProperties.SuspendLayout()
        Me.tabAbout.SuspendLayout()
        CType(Me.picLogoPlayerH, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtUrl
        '
        Me.txtUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtUrl.BackColor = System.Drawing.Color.AliceBlue
        Me.txtUrl.Location = New System.Drawing.Point(48, 4)
        Me.txtUrl.Name = "txtUrl"
        Me.txtUrl.Size = New System.Drawing.Size(408, 20)
        Me.txtUrl.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.txtUrl, "URL")
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.ForeColor = System.Drawing.Color.Cyan
        Me.Label1.Location = New System.Drawing.Point(4, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(40, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "http://"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'cmdStop
        '
        Me.cmdStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdStop.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdStop.Enabled = False
        Me.cmdStop.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdStop.Image = CType(resources.GetObject("cmdStop.Image"), System.Drawing.Image)
        Me.cmdStop.Location = New System.Drawing.Point(196, 380)
        Me.cmdStop.Name = "cmdStop"
        Me.cmdStop.Size = New System.Drawing.Size(22, 22)
        Me.cmdStop.TabIndex = 9
        Me.ToolTip1.SetToolTip(Me.cmdStop, "Stop")
        Me.cmdStop.UseVisualStyleBackColor = False
        '
        'cmdStart
        '
        Me.cmdStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdStart.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdStart.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdStart.Image = CType(resources.GetObject("cmdStart.Image"), System.Drawing.Image)
        Me.cmdStart.Location = New System.Drawing.Point(220, 380)
        Me.cmdStart.Name = "cmdStart"
        Me.cmdStart.Size = New System.Drawing.Size(22, 22)
        Me.cmdStart.TabIndex = 10
        Me.ToolTip1.SetToolTip(Me.cmdStart, "Play")
        Me.cmdStart.UseVisualStyleBackColor = False
        '
        'timDebug
        '
        Me.timDebug.Interval = 1000
        '
        'cmdScale100
        '
        Me.cmdScale100.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdScale100.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdScale100.Image = CType(resources.GetObject("cmdScale100.Image"), System.Drawing.Image)
        Me.cmdScale100.Location = New System.Drawing.Point(4, 64)
        Me.cmdScale100.Name = "cmdScale100"
        Me.cmdScale100.Size = New System.Drawing.Size(38, 22)
        Me.cmdScale100.TabIndex = 4
        Me.ToolTip1.SetToolTip(Me.cmdScale100, "Zoom")
        Me.cmdScale100.UseVisualStyleBackColor = False
        '
        'grpDisplay
        '
        Me.grpDisplay.BackColor = System.Drawing.Color.Transparent
        Me.grpDisplay.Controls.Add(Me.proConnecting)
        Me.grpDisplay.Controls.Add(Me.lblTitle)
        Me.grpDisplay.Controls.Add(Me.picDisplay)
        Me.grpDisplay.Controls.Add(Me.lblCaption)
        Me.grpDisplay.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.grpDisplay.Location = New System.Drawing.Point(44, 28)
        Me.grpDisplay.Name = "grpDisplay"
        Me.grpDisplay.Size = New System.Drawing.Size(460, 348)
        Me.grpDisplay.TabIndex = 12
        Me.grpDisplay.TabStop = False
        '
        'proConnecting
        '
        Me.proConnecting.BackColor = System.Drawing.Color.Black
        Me.proConnecting.Border = False
        Me.proConnecting.Location = New System.Drawing.Point(8, 44)
        Me.proConnecting.Maximum = 100
        Me.proConnecting.Minimum = 0
        Me.proConnecting.Name = "proConnecting"
        Me.proConnecting.ProgressBarColor = System.Drawing.Color.Cyan
        Me.proConnecting.Size = New System.Drawing.Size(228, 8)
        Me.proConnecting.TabIndex = 1
        Me.proConnecting.Value = 0
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Font = New System.Drawing.Font("Arial", 14.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.ForeColor = System.Drawing.Color.Cyan
        Me.lblTitle.Location = New System.Drawing.Point(4, 12)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(72, 22)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "lblTitle"
        '
        'picDisplay
        '
        Me.picDisplay.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picDisplay.BackColor = System.Drawing.Color.Transparent
        Me.picDisplay.Location = New System.Drawing.Point(4, 12)
        Me.picDisplay.Name = "picDisplay"
        Me.picDisplay.Size = New System.Drawing.Size(452, 308)
        Me.picDisplay.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.picDisplay.TabIndex = 50
        Me.picDisplay.TabStop = False
        '
        'lblCaption
        '
        Me.lblCaption.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.lblCaption.AutoSize = True
        Me.lblCaption.BackColor = System.Drawing.Color.White
        Me.lblCaption.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCaption.Location = New System.Drawing.Point(4, 320)
        Me.lblCaption.Name = "lblCaption"
        Me.lblCaption.Size = New System.Drawing.Size(0, 14)
        Me.lblCaption.TabIndex = 2
        Me.lblCaption.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'cmdScale050
        '
        Me.cmdScale050.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdScale050.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdScale050.Image = CType(resources.GetObject("cmdScale050.Image"), System.Drawing.Image)
        Me.cmdScale050.Location = New System.Drawing.Point(4, 36)
        Me.cmdScale050.Name = "cmdScale050"
        Me.cmdScale050.Size = New System.Drawing.Size(38, 22)
        Me.cmdScale050.TabIndex = 3
        Me.ToolTip1.SetToolTip(Me.cmdScale050, "Zoom")
        Me.cmdScale050.UseVisualStyleBackColor = False
        '
        'cmdScale200
        '
        Me.cmdScale200.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdScale200.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdScale200.Image = CType(resources.GetObject("cmdScale200.Image"), System.Drawing.Image)
        Me.cmdScale200.Location = New System.Drawing.Point(4, 120)
        Me.cmdScale200.Name = "cmdScale200"
        Me.cmdScale200.Size = New System.Drawing.Size(38, 22)
        Me.cmdScale200.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.cmdScale200, "Zoom")
        Me.cmdScale200.UseVisualStyleBackColor = False
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 437)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.sbpAverageSpeed, Me.sbpTotalTransfered, Me.sbpMessage})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(512, 20)
        Me.StatusBar1.TabIndex = 1
        '
        'sbpAverageSpeed
        '
        Me.sbpAverageSpeed.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpAverageSpeed.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpAverageSpeed.Name = "sbpAverageSpeed"
        Me.sbpAverageSpeed.ToolTipText = "Transmission speed (Kbits/s)"
        Me.sbpAverageSpeed.Width = 10
        '
        'sbpTotalTransfered
        '
        Me.sbpTotalTransfered.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.sbpTotalTransfered.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.sbpTotalTransfered.Name = "sbpTotalTransfered"
        Me.sbpTotalTransfered.ToolTipText = "KBytes received"
        Me.sbpTotalTransfered.Width = 10
        '
        'sbpMessage
        '
        Me.sbpMessage.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.sbpMessage.Name = "sbpMessage"
        Me.sbpMessage.ToolTipText = "Last status message"
        Me.sbpMessage.Width = 476
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.tabGeneral)
        Me.TabControl1.Controls.Add(Me.TabFavorites)
        Me.TabControl1.Controls.Add(Me.tabSecurity)
        Me.TabControl1.Controls.Add(Me.tabStatus)
        Me.TabControl1.Controls.Add(Me.tabAbout)
        Me.TabControl1.Location = New System.Drawing.Point(0, 4)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(512, 432)
        Me.TabControl1.TabIndex = 0
        '
        'tabGeneral
        '
        Me.tabGeneral.BackColor = System.Drawing.Color.Black
        Me.tabGeneral.Controls.Add(Me.picLogoPlayer)
        Me.tabGeneral.Controls.Add(Me.cmdScale150)
        Me.tabGeneral.Controls.Add(Me.cmdFavorites)
        Me.tabGeneral.Controls.Add(Me.lnkHome)
        Me.tabGeneral.Controls.Add(Me.picProtected)
        Me.tabGeneral.Controls.Add(Me.trkVolume)
        Me.tabGeneral.Controls.Add(Me.cmdMute)
        Me.tabGeneral.Controls.Add(Me.cmdStart)
        Me.tabGeneral.Controls.Add(Me.cmdStop)
        Me.tabGeneral.Controls.Add(Me.Label1)
        Me.tabGeneral.Controls.Add(Me.txtUrl)
        Me.tabGeneral.Controls.Add(Me.cmdScale200)
        Me.tabGeneral.Controls.Add(Me.cmdScale100)
        Me.tabGeneral.Controls.Add(Me.cmdScale050)
        Me.tabGeneral.Controls.Add(Me.grpDisplay)
        Me.tabGeneral.ForeColor = System.Drawing.SystemColors.ControlText
        Me.tabGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tabGeneral.Name = "tabGeneral"
        Me.tabGeneral.Size = New System.Drawing.Size(504, 406)
        Me.tabGeneral.TabIndex = 0
        Me.tabGeneral.Text = "General"
        '
        'picLogoPlayer
        '
        Me.picLogoPlayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picLogoPlayer.Image = CType(resources.GetObject("picLogoPlayer.Image"), System.Drawing.Image)
        Me.picLogoPlayer.Location = New System.Drawing.Point(8, 232)
        Me.picLogoPlayer.Name = "picLogoPlayer"
        Me.picLogoPlayer.Size = New System.Drawing.Size(23, 139)
        Me.picLogoPlayer.TabIndex = 60
        Me.picLogoPlayer.TabStop = False
        '
        'cmdScale150
        '
        Me.cmdScale150.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdScale150.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdScale150.Image = CType(resources.GetObject("cmdScale150.Image"), System.Drawing.Image)
        Me.cmdScale150.Location = New System.Drawing.Point(4, 92)
        Me.cmdScale150.Name = "cmdScale150"
        Me.cmdScale150.Size = New System.Drawing.Size(38, 22)
        Me.cmdScale150.TabIndex = 5
        Me.ToolTip1.SetToolTip(Me.cmdScale150, "Zoom")
        Me.cmdScale150.UseVisualStyleBackColor = False
        '
        'cmdFavorites
        '
        Me.cmdFavorites.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdFavorites.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdFavorites.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdFavorites.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdFavorites.Image = CType(resources.GetObject("cmdFavorites.Image"), System.Drawing.Image)
        Me.cmdFavorites.Location = New System.Drawing.Point(460, 4)
        Me.cmdFavorites.Name = "cmdFavorites"
        Me.cmdFavorites.Size = New System.Drawing.Size(22, 22)
        Me.cmdFavorites.TabIndex = 2
        Me.cmdFavorites.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ToolTip1.SetToolTip(Me.cmdFavorites, "Favorites")
        Me.cmdFavorites.UseVisualStyleBackColor = False
        '
        'lnkHome
        '
        Me.lnkHome.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkHome.AutoSize = True
        Me.lnkHome.BackColor = System.Drawing.Color.Transparent
        Me.lnkHome.ForeColor = System.Drawing.Color.Cyan
        Me.lnkHome.LinkColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lnkHome.Location = New System.Drawing.Point(300, 384)
        Me.lnkHome.Name = "lnkHome"
        Me.lnkHome.Size = New System.Drawing.Size(195, 13)
        Me.lnkHome.TabIndex = 11
        Me.lnkHome.TabStop = True
        Me.lnkHome.Text = "http://www.tuner-vendor.example"
        Me.lnkHome.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.lnkHome, "Visit the GarviRel website")
        Me.lnkHome.VisitedLinkColor = System.Drawing.Color.Cyan
        '
        'picProtected
        '
        Me.picProtected.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.picProtected.BackColor = System.Drawing.Color.Transparent
        Me.picProtected.Image = CType(resources.GetObject("picProtected.Image"), System.Drawing.Image)
        Me.picProtected.Location = New System.Drawing.Point(484, 4)
        Me.picProtected.Name = "picProtected"
        Me.picProtected.Size = New System.Drawing.Size(16, 16)
        Me.picProtected.TabIndex = 56
        Me.picProtected.TabStop = False
        Me.ToolTip1.SetToolTip(Me.picProtected, "Restricted access")
        '
        'trkVolume
        '
        Me.trkVolume.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.trkVolume.AutoSize = False
        Me.trkVolume.BackColor = System.Drawing.Color.Silver
        Me.trkVolume.LargeChange = 10
        Me.trkVolume.Location = New System.Drawing.Point(36, 380)
        Me.trkVolume.Maximum = 100
        Me.trkVolume.Name = "trkVolume"
        Me.trkVolume.Size = New System.Drawing.Size(156, 20)
        Me.trkVolume.TabIndex = 8
        Me.trkVolume.TickFrequency = 10
        Me.ToolTip1.SetToolTip(Me.trkVolume, "Sound volume")
        '
        'cmdMute
        '
        Me.cmdMute.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdMute.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdMute.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdMute.Image = CType(resources.GetObject("cmdMute.Image"), System.Drawing.Image)
        Me.cmdMute.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.cmdMute.Location = New System.Drawing.Point(8, 380)
        Me.cmdMute.Name = "cmdMute"
        Me.cmdMute.Size = New System.Drawing.Size(24, 22)
        Me.cmdMute.TabIndex = 7
        Me.cmdMute.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ToolTip1.SetToolTip(Me.cmdMute, "Mute")
        Me.cmdMute.UseVisualStyleBackColor = False
        '
        'TabFavorites
        '
        Me.TabFavorites.Controls.Add(Me.cmdFavDelNode)
        Me.TabFavorites.Controls.Add(Me.cmdFavNewNode)
        Me.TabFavorites.Controls.Add(Me.cmdFavNewFolder)
        Me.TabFavorites.Controls.Add(Me.treeFavorites)
        Me.TabFavorites.Location = New System.Drawing.Point(4, 22)
        Me.TabFavorites.Name = "TabFavorites"
        Me.TabFavorites.Size = New System.Drawing.Size(504, 406)
        Me.TabFavorites.TabIndex = 4
        Me.TabFavorites.Text = "Favorites"
        '
        'cmdFavDelNode
        '
        Me.cmdFavDelNode.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmdFavDelNode.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdFavDelNode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdFavDelNode.ForeColor = System.Drawing.Color.Red
        Me.cmdFavDelNode.Location = New System.Drawing.Point(8, 380)
        Me.cmdFavDelNode.Name = "cmdFavDelNode"
        Me.cmdFavDelNode.Size = New System.Drawing.Size(140, 23)
        Me.cmdFavDelNode.TabIndex = 3
        Me.cmdFavDelNode.Text = "&Delete Selected Favorite"
        Me.cmdFavDelNode.UseVisualStyleBackColor = False
        '
        'cmdFavNewNode
        '
        Me.cmdFavNewNode.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdFavNewNode.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdFavNewNode.ForeColor = System.Drawing.Color.Blue
        Me.cmdFavNewNode.Location = New System.Drawing.Point(8, 4)
        Me.cmdFavNewNode.Name = "cmdFavNewNode"
        Me.cmdFavNewNode.Size = New System.Drawing.Size(120, 23)
        Me.cmdFavNewNode.TabIndex = 0
        Me.cmdFavNewNode.Text = "&Bookmark this site"
        Me.cmdFavNewNode.UseVisualStyleBackColor = False
        '
        'cmdFavNewFolder
        '
        Me.cmdFavNewFolder.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdFavNewFolder.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdFavNewFolder.ForeColor = System.Drawing.Color.Blue
        Me.cmdFavNewFolder.Location = New System.Drawing.Point(132, 4)
        Me.cmdFavNewFolder.Name = "cmdFavNewFolder"
        Me.cmdFavNewFolder.Size = New System.Drawing.Size(76, 23)
        Me.cmdFavNewFolder.TabIndex = 1
        Me.cmdFavNewFolder.Text = "&New Folder"
        Me.cmdFavNewFolder.UseVisualStyleBackColor = False
        '
        'treeFavorites
        '
        Me.treeFavorites.AllowDrop = True
        Me.treeFavorites.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.treeFavorites.BackColor = System.Drawing.Color.AliceBlue
        Me.treeFavorites.ImageIndex = 2
        Me.treeFavorites.ImageList = Me.ImageList16Favorites
        Me.treeFavorites.LabelEdit = True
        Me.treeFavorites.Location = New System.Drawing.Point(4, 32)
        Me.treeFavorites.Name = "treeFavorites"
        Me.treeFavorites.SelectedImageIndex = 0
        Me.treeFavorites.Size = New System.Drawing.Size(500, 344)
        Me.treeFavorites.TabIndex = 2
        '
        'ImageList16Favorites
        '
        Me.ImageList16Favorites.ImageStream = CType(resources.GetObject("ImageList16Favorites.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16Favorites.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16Favorites.Images.SetKeyName(0, "")
        Me.ImageList16Favorites.Images.SetKeyName(1, "")
        Me.ImageList16Favorites.Images.SetKeyName(2, "")
        '
        'tabSecurity
        '
        Me.tabSecurity.Controls.Add(Me.GroupBox1)
        Me.tabSecurity.Controls.Add(Me.cmdSecurityClear)
        Me.tabSecurity.Controls.Add(Me.Label8)
        Me.tabSecurity.Controls.Add(Me.Label7)
        Me.tabSecurity.Controls.Add(Me.Label5)
        Me.tabSecurity.Controls.Add(Me.txtSessionKey)
        Me.tabSecurity.Controls.Add(Me.txtHttpPassword)
        Me.tabSecurity.Controls.Add(Me.txtHttpUser)
        Me.tabSecurity.Controls.Add(Me.Label4)
        Me.tabSecurity.Controls.Add(Me.Label3)
        Me.tabSecurity.Controls.Add(Me.Label2)
        Me.tabSecurity.Location = New System.Drawing.Point(4, 22)
        Me.tabSecurity.Name = "tabSecurity"
        Me.tabSecurity.Size = New System.Drawing.Size(504, 406)
        Me.tabSecurity.TabIndex = 1
        Me.tabSecurity.Text = "Security"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.picSecurityProtected)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.Location = New System.Drawing.Point(8, 136)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(288, 76)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Notice"
        '
        'picSecurityProtected
        '
        Me.picSecurityProtected.Image = CType(resources.GetObject("picSecurityProtected.Image"), System.Drawing.Image)
        Me.picSecurityProtected.Location = New System.Drawing.Point(268, 48)
        Me.picSecurityProtected.Name = "picSecurityProtected"
        Me.picSecurityProtected.Size = New System.Drawing.Size(16, 16)
        Me.picSecurityProtected.TabIndex = 60
        Me.picSecurityProtected.TabStop = False
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(8, 20)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(256, 48)
        Me.Label6.TabIndex = 0
        Me.Label6.Text = "When a secret key, user name or password is defined in the Security tab, this ico" & _
            "n is displayed near the URL input field:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdSecurityClear
        '
        Me.cmdSecurityClear.BackColor = System.Drawing.Color.PaleTurquoise
        Me.cmdSecurityClear.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.cmdSecurityClear.ForeColor = System.Drawing.Color.Blue
        Me.cmdSecurityClear.Location = New System.Drawing.Point(436, 8)
        Me.cmdSecurityClear.Name = "cmdSecurityClear"
        Me.cmdSecurityClear.Size = New System.Drawing.Size(64, 22)
        Me.cmdSecurityClear.TabIndex = 1
        Me.cmdSecurityClear.Text = "&Clear All"
        Me.cmdSecurityClear.UseVisualStyleBackColor = False
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(4, 84)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(490, 16)
        Me.Label8.TabIndex = 5
        Me.Label8.Text = "If the show resides in a password protected web directory, enter user name and pa" & _
            "ssword here:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(12, 36)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(296, 16)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "If the transmission is encrypted enter the secret key here:"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(8, 12)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(428, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "To view public (unencrypted) streams, make sure all input fields are cleared."
        '
        'txtSessionKey
        '
        Me.txtSessionKey.BackColor = System.Drawing.Color.AliceBlue
        Me.txtSessionKey.Location = New System.Drawing.Point(76, 56)
        Me.txtSessionKey.Name = "txtSessionKey"
        Me.txtSessionKey.Size = New System.Drawing.Size(288, 20)
        Me.txtSessionKey.TabIndex = 4
        '
        'txtHttpPassword
        '
        Me.txtHttpPassword.BackColor = System.Drawing.Color.AliceBlue
        Me.txtHttpPassword.Location = New System.Drawing.Point(268, 104)
        Me.txtHttpPassword.Name = "txtHttpPassword"
        Me.txtHttpPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtHttpPassword.Size = New System.Drawing.Size(128, 20)
        Me.txtHttpPassword.TabIndex = 9
        '
        'txtHttpUser
        '
        Me.txtHttpUser.BackColor = System.Drawing.Color.AliceBlue
        Me.txtHttpUser.Location = New System.Drawing.Point(76, 104)
        Me.txtHttpUser.Name = "txtHttpUser"
        Me.txtHttpUser.Size = New System.Drawing.Size(128, 20)
        Me.txtHttpUser.TabIndex = 7
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(36, 60)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 16)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Key:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(204, 108)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(60, 16)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Password:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(36, 108)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(36, 16)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "User:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'tabStatus
        '
        Me.tabStatus.Controls.Add(Me.grpStatusProperties)
        Me.tabStatus.Controls.Add(Me.lstStatus)
        Me.tabStatus.Location = New System.Drawing.Point(4, 22)
        Me.tabStatus.Name = "tabStatus"
        Me.tabStatus.Size = New System.Drawing.Size(504, 406)
        Me.tabStatus.TabIndex = 2
        Me.tabStatus.Text = "Status"
        '
        'grpStatusProperties
        '
        Me.grpStatusProperties.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusAudioSampling)
        Me.grpStatusProperties.Controls.Add(Me.Label13)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusAudioBandwidth)
        Me.grpStatusProperties.Controls.Add(Me.Label18)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusAudioStatus)
        Me.grpStatusProperties.Controls.Add(Me.Label20)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusImgQuality)
        Me.grpStatusProperties.Controls.Add(Me.Label14)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusImgSize)
        Me.grpStatusProperties.Controls.Add(Me.Label12)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusImgBandwidth)
        Me.grpStatusProperties.Controls.Add(Me.Label10)
        Me.grpStatusProperties.Controls.Add(Me.lblStatusImgStatus)
        Me.grpStatusProperties.Controls.Add(Me.Label9)
        Me.grpStatusProperties.Location = New System.Drawing.Point(4, 296)
        Me.grpStatusProperties.Name = "grpStatusProperties"
        Me.grpStatusProperties.Size = New System.Drawing.Size(500, 104)
        Me.grpStatusProperties.TabIndex = 3
        Me.grpStatusProperties.TabStop = False
        Me.grpStatusProperties.Text = "Properties"
        '
        'lblStatusAudioSampling
        '
        Me.lblStatusAudioSampling.Location = New System.Drawing.Point(360, 64)
        Me.lblStatusAudioSampling.Name = "lblStatusAudioSampling"
        Me.lblStatusAudioSampling.Size = New System.Drawing.Size(48, 16)
        Me.lblStatusAudioSampling.TabIndex = 13
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(248, 64)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(108, 16)
        Me.Label13.TabIndex = 12
        Me.Label13.Text = "Sampling rate (Hz):"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatusAudioBandwidth
        '
        Me.lblStatusAudioBandwidth.Location = New System.Drawing.Point(360, 44)
        Me.lblStatusAudioBandwidth.Name = "lblStatusAudioBandwidth"
        Me.lblStatusAudioBandwidth.Size = New System.Drawing.Size(48, 16)
        Me.lblStatusAudioBandwidth.TabIndex = 11
        '
        'Label18
        '
        Me.Label18.Location = New System.Drawing.Point(248, 44)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(108, 16)
        Me.Label18.TabIndex = 10
        Me.Label18.Text = "Bandwidth (Kbps):"
        Me.Label18.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatusAudioStatus
        '
        Me.lblStatusAudioStatus.Location = New System.Drawing.Point(280, 24)
        Me.lblStatusAudioStatus.Name = "lblStatusAudioStatus"
        Me.lblStatusAudioStatus.Size = New System.Drawing.Size(104, 16)
        Me.lblStatusAudioStatus.TabIndex = 9
        '
        'Label20
        '
        Me.Label20.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label20.Location = New System.Drawing.Point(228, 24)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(48, 16)
        Me.Label20.TabIndex = 8
        Me.Label20.Text = "Audio:"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatusImgQuality
        '
        Me.lblStatusImgQuality.Location = New System.Drawing.Point(144, 64)
        Me.lblStatusImgQuality.Name = "lblStatusImgQuality"
        Me.lblStatusImgQuality.Size = New System.Drawing.Size(48, 16)
        Me.lblStatusImgQuality.TabIndex = 5
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(32, 64)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(108, 16)
        Me.Label14.TabIndex = 4
        Me.Label14.Text = "Quality (%):"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatusImgSize
        '
        Me.lblStatusImgSize.Location = New System.Drawing.Point(144, 84)
        Me.lblStatusImgSize.Name = "lblStatusImgSize"
        Me.lblStatusImgSize.Size = New System.Drawing.Size(80, 16)
        Me.lblStatusImgSize.TabIndex = 7
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(32, 84)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(108, 16)
        Me.Label12.TabIndex = 6
        Me.Label12.Text = "Size:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatusImgBandwidth
        '
        Me.lblStatusImgBandwidth.Location = New System.Drawing.Point(144, 44)
        Me.lblStatusImgBandwidth.Name = "lblStatusImgBandwidth"
        Me.lblStatusImgBandwidth.Size = New System.Drawing.Size(48, 16)
        Me.lblStatusImgBandwidth.TabIndex = 3
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(32, 44)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(108, 16)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "Bandwidth (Kbps):"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lblStatusImgStatus
        '
        Me.lblStatusImgStatus.Location = New System.Drawing.Point(64, 24)
        Me.lblStatusImgStatus.Name = "lblStatusImgStatus"
        Me.lblStatusImgStatus.Size = New System.Drawing.Size(104, 16)
        Me.lblStatusImgStatus.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(12, 24)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(48, 16)
        Me.Label9.TabIndex = 0
        Me.Label9.Text = "Images:"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'lstStatus
        '
        Me.lstStatus.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstStatus.BackColor = System.Drawing.Color.AliceBlue
        Me.lstStatus.HorizontalScrollbar = True
        Me.lstStatus.Location = New System.Drawing.Point(4, 4)
        Me.lstStatus.Name = "lstStatus"
        Me.lstStatus.Size = New System.Drawing.Size(500, 290)
        Me.lstStatus.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.lstStatus, "Status log")
        '
        'tabAbout
        '
        Me.tabAbout.BackColor = System.Drawing.Color.Black
        Me.tabAbout.Controls.Add(Me.picLogoPlayerH)
        Me.tabAbout.Controls.Add(Me.Label54)
        Me.tabAbout.Controls.Add(Me.lblVersion)
        Me.tabAbout.Controls.Add(Me.Label31)
        Me.tabAbout.Controls.Add(Me.txtAboutInstallationCode)
        Me.tabAbout.Controls.Add(Me.lnkAboutHome)
        Me.tabAbout.Controls.Add(Me.Label36)
        Me.tabAbout.Controls.Add(Me.lblCopyright)
        Me.tabAbout.Controls.Add(Me.lblDescription)
        Me.tabAbout.Location = New System.Drawing.Point(4, 22)
        Me.tabAbout.Name = "tabAbout"
        Me.tabAbout.Size = New System.Drawing.Size(504, 406)
        Me.tabAbout.TabIndex = 3
        Me.tabAbout.Text = "About"
        '
        'picLogoPlayerH
        '
        Me.picLogoPlayerH.Image = CType(resources.GetObject("picLogoPlayerH.Image"), System.Drawing.Image)
        Me.picLogoPlayerH.Location = New System.Drawing.Point(4, 8)
        Me.picLogoPlayerH.Name = "picLogoPlayerH"
        Me.picLogoPlayerH.Size = New System.Drawing.Size(139, 23)
        Me.picLogoPlayerH.TabIndex = 29
        Me.picLogoPlayerH.TabStop = False
        '
        'Label54
        '
        Me.Label54.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label54.ForeColor = System.Drawing.Color.White
        Me.Label54.Location = New System.Drawing.Point(4, 40)
        Me.Label54.Name = "Label54"
        Me.Label54.Size = New System.Drawing.Size(56, 20)
        Me.Label54.TabIndex = 0
        Me.Label54.Text = "Version"
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.ForeColor = System.Drawing.Color.White
        Me.lblVersion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblVersion.Location = New System.Drawing.Point(64, 40)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(260, 20)
        Me.lblVersion.TabIndex = 1
        Me.lblVersion.Text = "Application Version"
        '
        'Label31
        '
        Me.Label31.ForeColor = System.Drawing.Color.White
        Me.Label31.Location = New System.Drawing.Point(4, 204)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(36, 16)
        Me.Label31.TabIndex = 5
        Me.Label31.Text = "Serial:"
        Me.ToolTip1.SetToolTip(Me.Label31, "Computer Code")
        '
        'txtAboutInstallationCode
        '
        Me.txtAboutInstallationCode.BackColor = System.Drawing.Color.Black
        Me.txtAboutInstallationCode.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtAboutInstallationCode.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtAboutInstallationCode.ForeColor = System.Drawing.Color.White
        Me.txtAboutInstallationCode.Location = New System.Drawing.Point(44, 204)
        Me.txtAboutInstallationCode.Name = "txtAboutInstallationCode"
        Me.txtAboutInstallationCode.ReadOnly = True
        Me.txtAboutInstallationCode.Size = New System.Drawing.Size(280, 16)
        Me.txtAboutInstallationCode.TabIndex = 6
        Me.ToolTip1.SetToolTip(Me.txtAboutInstallationCode, "Computer Code")
        '
        'lnkAboutHome
        '
        Me.lnkAboutHome.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lnkAboutHome.AutoSize = True
        Me.lnkAboutHome.LinkColor = System.Drawing.Color.Cyan
        Me.lnkAboutHome.Location = New System.Drawing.Point(300, 384)
        Me.lnkAboutHome.Name = "lnkAboutHome"
        Me.lnkAboutHome.Size = New System.Drawing.Size(195, 13)
        Me.lnkAboutHome.TabIndex = 7
        Me.lnkAboutHome.TabStop = True
        Me.lnkAboutHome.Text = "http://www.tuner-vendor.example"
        Me.lnkAboutHome.TextAlign = System.Drawing.ContentAlignment.TopRight
        Me.ToolTip1.SetToolTip(Me.lnkAboutHome, "Visit the GarviRel website")
        Me.lnkAboutHome.VisitedLinkColor = System.Drawing.Color.Cyan
        '
        'Label36
        '
        Me.Label36.ForeColor = System.Drawing.Color.White
        Me.Label36.Location = New System.Drawing.Point(4, 128)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(320, 68)
        Me.Label36.TabIndex = 4
        Me.Label36.Text = resources.GetString("Label36.Text")
        '
        'lblCopyright
        '
        Me.lblCopyright.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.White
        Me.lblCopyright.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCopyright.Location = New System.Drawing.Point(4, 64)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(320, 23)
        Me.lblCopyright.TabIndex = 2
        Me.lblCopyright.Text = "Application Copyright"
        '
        'lblDescription
        '
        Me.lblDescription.ForeColor = System.Drawing.Color.White
        Me.lblDescription.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDescription.Location = New System.Drawing.Point(4, 88)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(320, 36)
        Me.lblDescription.TabIndex = 3
        Me.lblDescription.Text = "Application Description"
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "")
        Me.ImageList16.Images.SetKeyName(1, "")
        '
        'timAnimateUI
        '
        Me.timAnimateUI.Interval = 200
        '
        'frmMain
        '
        Me.AcceptButton = Me.cmdStart
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.ClientSize = New System.Drawing.Size(512, 457)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(260, 224)
        Me.Name = "frmMain"
        Me.grpDisplay.ResumeLayout(False)
        Me.grpDisplay.PerformLayout()
        CType(Me.picDisplay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpAverageSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpTotalTransfered, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.sbpMessage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.tabGeneral.ResumeLayout(False)
        Me.tabGeneral.PerformLayout()
        CType(Me.picLogoPlayer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picProtected, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkVolume, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabFavorites.ResumeLayout(False)
        Me.tabSecurity.ResumeLayout(False)
        Me.tabSecurity.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.picSecurityProtected, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabStatus.ResumeLayout(False)
        Me.grpStatusProperties.ResumeLayout(False)
        Me.tabAbout.ResumeLayout(False)
        Me.tabAbout.PerformLayout()
        CType(Me.picLogoPlayerH, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents txtUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmdStop As System.Windows.Forms.Button
    Friend WithEvents cmdStart As System.Windows.Forms.Button
    Friend WithEvents timDebug As System.Windows.Forms.Timer
    Friend WithEvents cmdScale100 As System.Windows.Forms.Button
    Friend WithEvents grpDisplay As System.Windows.Forms.GroupBox
    Friend WithEvents lblCaption As System.Windows.Forms.Label
    Friend WithEvents picDisplay As System.Windows.Forms.PictureBox
    Friend WithEvents cmdScale050 As System.Windows.Forms.Button
    Friend WithEvents cmdScale200 As System.Windows.Forms.Button
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents sbpAverageSpeed As System.Windows.Forms.StatusBarPanel
    Friend WithEvents sbpTotalTransfered As System.Windows.Forms.StatusBarPanel
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents tabGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tabSecurity As System.Windows.Forms.TabPage
    Friend WithEvents txtSessionKey As System.Windows.Forms.TextBox
    Friend WithEvents txtHttpPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtHttpUser As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents tabStatus As System.Windows.Forms.TabPage
    Friend WithEvents lstStatus As System.Windows.Forms.ListBox
    Friend WithEvents trkVolume As System.Windows.Forms.TrackBar
    Friend WithEvents cmdMute As System.Windows.Forms.Button
    Friend WithEvents sbpMessage As System.Windows.Forms.StatusBarPanel
    Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cmdSecurityClear As System.Windows.Forms.Button
    Friend WithEvents picProtected As System.Windows.Forms.PictureBox
    Friend WithEvents picSecurityProtected As System.Windows.Forms.PictureBox
    Friend WithEvents lnkHome As System.Windows.Forms.LinkLabel
    Friend WithEvents tabAbout As System.Windows.Forms.TabPage
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents lblCopyright As System.Windows.Forms.Label
    Friend WithEvents lblDescription As System.Windows.Forms.Label
    Friend WithEvents lnkAboutHome As System.Windows.Forms.LinkLabel
    Friend WithEvents TabFavorites As System.Windows.Forms.TabPage
    Friend WithEvents treeFavorites As GarveNex.CFavTree
    Friend WithEvents cmdFavDelNode As System.Windows.Forms.Button
    Friend WithEvents cmdFavNewNode As System.Windows.Forms.Button
    Friend WithEvents cmdFavNewFolder As System.Windows.Forms.Button
    Friend WithEvents ImageList16Favorites As System.Windows.Forms.ImageList
    Friend WithEvents grpStatusProperties As System.Windows.Forms.GroupBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents lblStatusImgStatus As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents lblStatusImgBandwidth As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents lblStatusImgSize As System.Windows.Forms.Label
    Friend WithEvents lblStatusImgQuality As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents lblStatusAudioSampling As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents lblStatusAudioBandwidth As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents lblStatusAudioStatus As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents txtAboutInstallationCode As System.Windows.Forms.TextBox
    Friend WithEvents Label54 As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents cmdFavorites As System.Windows.Forms.Button
    Friend WithEvents cmdScale150 As System.Windows.Forms.Button
    Friend WithEvents picLogoPlayer As System.Windows.Forms.PictureBox
    Friend WithEvents picLogoPlayerH As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents proConnecting As GarveNex.CProgress
    Friend WithEvents timAnimateUI As System.Windows.Forms.Timer

End Class
