''' <summary>
''' Main window of a streaming player. It turns the user's address into an index URL, connects
''' through a CDownload object, and passes the transfer to a CDemux that can yield a JPEG codec and
''' a Vorbis codec for the picture box and audio. Transfer, demux and codec events are marshalled
''' through Me.Invoke to matching process_* methods, which update the controls. Whether a session is
''' running is read only from cmdStop.Enabled, so the order in which start, stop, connect and the
''' DISCONNECTED handler toggle cmdStart and cmdStop is the session state. Settings, window size and
''' the favorites tree are loaded in Load and written back on Closing; favorites are also saved when
''' their tab is left.
''' </summary>
Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Const FORM_TITLE As String = "GarveNex"
    ''' <summary>
    ''' One minute in milliseconds (1 * 60 * 1000 = 60000), passed as the connect timeout.
    ''' </summary>
    Private Const GENERAL_TIMEOUT As Integer = 1 * 60 * 1000
    ''' <summary>
    ''' Appended by format_index_url to any address that does not already end with it.
    ''' </summary>
    Private Const INDEX_FILE_NAME As String = "index.xml"
    Private Const REG_KEY_APPNAME As String = "GarveNex"
    Private Const REG_KEY_SECTION As String = "state"
    ''' <summary>
    ''' Registry value that holds the encoded installation code between runs.
    ''' </summary>
    Private Const REG_KEY_INSTALLCODE As String = "A10"

    ''' <summary>
    ''' Only the download object exists from construction on; the demuxer and codecs are replaced
    ''' for each session, and WithEvents rebinds their handlers on every assignment.
    ''' </summary>
    Private WithEvents mTransfer_obj As CDownload = New CDownload
    Private WithEvents mDemux_obj As CDemux = Nothing
    Private WithEvents mCodecJpg_obj As ICodec = Nothing
    Private WithEvents mCodecVorbis_obj As ICodec = Nothing
    Private mSettings_obj As CSettings = Nothing
    Private mPing_obj As CPing = Nothing

    ''' <summary>
    ''' Set by disconnect and Closing so late RECEIVING_DATA events stop updating the speed and
    ''' total panels.
    ''' </summary>
    Private mCancelTransfer_bool As Boolean = False
    ''' <summary>
    ''' Margins between grpDisplay and the form edges, measured once in Load and kept by both fit_*
    ''' methods.
    ''' </summary>
    Private mOuter_horizontal_delta_int As Integer
    Private mOuter_vertical_delta_int As Integer
    ''' <summary>
    ''' True only while fit_form_to_image runs, so the Layout handler does not stretch grpDisplay
    ''' back to the old form size.
    ''' </summary>
    Private mResizingDisplayArea_bool As Boolean = False
    ''' <summary>
    ''' Dirty flag for the favorites tree; save_favorites writes the file only while it is set.
    ''' </summary>
    Private mFavoritesChanged_bool As Boolean = False
    ''' <summary>
    ''' Signature shared by all process_* methods; event enums travel as Integer inside an Object
    ''' array passed to Invoke.
    ''' </summary>
    Delegate Sub ProcessNetWorkMessageType(ByVal message_int As Integer, ByVal text_str As String)

#Region " Start-up state and Form events"
    <STAThread()> _
    Public Shared Sub Main()
        ' Runs the default form instance as the application's main window.
        System.Windows.Forms.Application.Run(My.Forms.frmMain)
    End Sub

    ''' <summary>
    ''' Startup order matters: settings fill the text boxes before the installation-code check,
    ''' margins are measured before the saved size is applied, and a command-line address starts a
    ''' session last.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim assembly_info_obj As CAssemblyInfo
        Dim tag_str As String
        Dim initial_page_index_str As String
        Dim initial_form_size_int As Integer
        Dim key_id As System.Guid

        ' An audio setup error is only logged; the form keeps loading without it.
        Audio_obj = New CAudio(Me)
        If Audio_obj.ErrorCode <> 0 Then
            print_status(Audio_obj.ErrorStr)
        End If
        ' load_settings may already fill txtAboutInstallationCode, so the registry lookup below
        ' runs only when the settings file had no code.
        load_settings()
        reset_gui()

        With grpDisplay
            ' Measured before the stored width and height are applied, so the margins reflect the
            ' designed layout; for example a form 800 wide with grpDisplay at Left 8 and Width 770
            ' gives a horizontal delta of 22.
            mOuter_horizontal_delta_int = Me.Width - (.Left + .Width)
            mOuter_vertical_delta_int = Me.Height - (.Top + .Height)
        End With

        assembly_info_obj = New CAssemblyInfo
        tag_str = assembly_info_obj.Version & " "
        tag_str &= "R"
        lblVersion.Text = tag_str
        lblCopyright.Text = assembly_info_obj.Copyright
        lblDescription.Text = assembly_info_obj.Description

        If Len(txtAboutInstallationCode.Text) = 0 Then
            Dim key_str As String
            key_str = GetSetting(REG_KEY_APPNAME, REG_KEY_SECTION, REG_KEY_INSTALLCODE, "")
            ' First run on this machine: a new lowercase GUID becomes the code and is stored
            ' encoded; later runs decode the stored value.
            If Len(key_str) = 0 Then
                key_id = System.Guid.NewGuid
                key_str = LCase(key_id.ToString)
                SaveSetting(REG_KEY_APPNAME, REG_KEY_SECTION, REG_KEY_INSTALLCODE, CQcode.Encode(key_str, CQcode.CipherCodes.NETWORK_2_WAY))
            Else
                key_str = CQcode.Decode(key_str, CQcode.CipherCodes.NETWORK_2_WAY)
            End If
            ' The plain code is shown here and is also written to the settings file by
            ' save_settings on close.
            txtAboutInstallationCode.Text = key_str
        End If

        ' The home link carries title, version and installation code as query parameters, using
        ' the label text as the base address.
        With lnkHome.Links.Item(0)
            .LinkData = lnkHome.Text & "/index.htm" & _
                    "?t=" & assembly_info_obj.Title & _
                    "&v=" & assembly_info_obj.Version & _
                    "&c=" & txtAboutInstallationCode.Text
        End With

        ' The About page link reuses the same target.
        lnkAboutHome.Links.Item(0).LinkData = lnkHome.Links.Item(0).LinkData()

        ' Val gives 0 for a missing or non-numeric entry, so the designed size is kept in that
        ' case.
        initial_form_size_int = Val(mSettings_obj.Item("frmMain.Width"))
        If initial_form_size_int > 0 Then
            Me.Width = initial_form_size_int
        End If

        initial_form_size_int = Val(mSettings_obj.Item("frmMain.Height"))
        If initial_form_size_int > 0 Then
            Me.Height = initial_form_size_int
        End If

        load_favorites()

        initial_page_index_str = Command().Trim
        If Len(initial_page_index_str) > Len("http://") AndAlso _
            (LCase(initial_page_index_str).StartsWith("bstp://") Or _
             LCase(initial_page_index_str).StartsWith("http://")) Then
            txtUrl.Text = Mid(initial_page_index_str, Len("http://") + 1)
            ' Repaints the form before the blocking connect starts.
            Me.Refresh()
            start_receiving_data()
        End If
    End Sub

    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Static so the save and disconnect steps run once per process even if Closing is raised
        ' again.
        Static closing_bool As Boolean

        If Not closing_bool Then
            closing_bool = True
            save_settings()
            save_favorites()
            If transfer_in_progress Then
                ' The cancel flag is raised and cmdStop disabled before disconnecting, so
                ' transfer_in_progress reads False and stats events are ignored.
                mCancelTransfer_bool = True
                cmdStop.Enabled = False
                print_status("quitting...")
                Call disconnect()
            End If
            Audio_obj = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Exposes the displayed installation code to other classes.
    ''' </summary>
    Friend ReadOnly Property InstallationCode() As String
        Get
            Return txtAboutInstallationCode.Text
        End Get
    End Property

#End Region '----------------------------------- Start-up and main Form events -----------------------------------


#Region " Resize and Layout"

    Private Sub frmMain_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Only layouts that name both an affected control and property resize grpDisplay, and
        ' never while fit_form_to_image is setting sizes itself.
        If (Not e.AffectedControl Is Nothing) And (Not e.AffectedProperty Is Nothing) AndAlso _
            Not mResizingDisplayArea_bool Then
            fit_display_area_to_form()
        End If
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Hides the home link when its width plus 25 pixels would reach the right edge of
        ' cmdStart.
        lnkHome.Visible = ((Me.Width - (lnkHome.Width + 25)) > (cmdStart.Left + cmdStart.Width))
        ShowLogoPlayer()
    End Sub
#End Region '----------------------------------- Resizing and Layout -----------------------------------


#Region " Non Client Events"

    Private Sub cmdFavorites_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFavorites.Click
        ' Index 1 is the favorites tab; DoEvents lets it paint at once.
        TabControl1.SelectedIndex = 1
        Application.DoEvents()
    End Sub

    Private Sub cmdStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        Call start_receiving_data()
    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        Call stop_receiving_data()
    End Sub

    ''' <summary>
    ''' The factors are roughly the square roots of 0.5, 1.5 and 2, so each scales the image area by
    ''' that amount; a 320 x 240 image with cmdScale200 gives 320 * 1.414 = 452 by 240 * 1.414 =
    ''' 339, which fit_form_to_image then frames.
    ''' </summary>
    Private Sub cmdScale_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdScale050.Click, cmdScale150.Click, cmdScale200.Click, cmdScale100.Click
        Dim scale_sng As Single
        Dim jpg_width_int As Integer
        Dim jpg_height_int As Integer

        ' Scaling needs a running session with an image codec, because the native size comes from
        ' CodecJpg.
        If transfer_in_progress And (mCodecJpg_obj IsNot Nothing) Then
            With CType(mCodecJpg_obj, CodecJpg)
                jpg_width_int = .Width
                jpg_height_int = .Height
                With CType(sender, Control)
                    Select Case .Name
                        Case "cmdScale050"
                            scale_sng = 0.707
                        Case "cmdScale150"
                            scale_sng = 1.225
                        Case "cmdScale200"
                            scale_sng = 1.414
                        Case Else
                            scale_sng = 1.0
                    End Select
                End With

                jpg_width_int = jpg_width_int * scale_sng
                jpg_height_int = jpg_height_int * scale_sng

                fit_form_to_image(jpg_width_int, jpg_height_int)
            End With
        End If
    End Sub

    Private Sub cmdMute_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdMute.Click
        ' cmdMute.Tag holds the playback-enabled Boolean; this flips it, updates the icon, then
        ' applies the new state to the codec.
        set_UI_Playback_Mp3(Not CBool(cmdMute.Tag))
        enable_audio_playback(is_audio_playback_enabled())
    End Sub

    Private Sub trkVolume_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkVolume.Scroll
        Dim codec_vorbis_obj As CodecVorbis

        ' Volume changes reach the codec only while playback is enabled; otherwise
        ' enable_audio_playback applies the slider value when sound is re-enabled.
        If is_audio_playback_enabled() AndAlso mCodecVorbis_obj IsNot Nothing Then
            codec_vorbis_obj = mCodecVorbis_obj
            codec_vorbis_obj.PlaybackVolume = trkVolume.Value
        End If
    End Sub

    Private Sub lnkHome_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAboutHome.LinkClicked, lnkHome.LinkClicked
        e.Link.Visited = True
        ' LinkData holds the full URL built in Load; Process.Start opens it with the system's
        ' handler.
        System.Diagnostics.Process.Start(CStr(e.Link.LinkData))
    End Sub

    Private Sub cmdSecurityClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSecurityClear.Click
        ' Cleared values are persisted by the next save_settings.
        txtSessionKey.Text = ""
        txtHttpUser.Text = ""
        txtHttpPassword.Text = ""
    End Sub

    Private Sub treeFavorites_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeFavorites.DoubleClick
        If treeFavorites.SelectedNode IsNot Nothing Then
            ' Page nodes carry their index URL in Tag, as set by cmdFavNewNode_Click.
            txtUrl.Text = treeFavorites.SelectedNode.Tag
            TabControl1.SelectedIndex = 0
            Application.DoEvents()

            ' stop_receiving_data disables cmdStop, so the following start sees no transfer in
            ' progress and can begin without waiting for the DISCONNECTED event.
            stop_receiving_data()
            start_receiving_data()
        End If
    End Sub

    Private Sub treeFavorites_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles treeFavorites.AfterLabelEdit
        mFavoritesChanged_bool = True
    End Sub

    Private Sub cmdFavNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFavNewFolder.Click
        Dim open_folder_node As TreeNode

        ' The two image indexes are the normal and selected icons, the same pair used for the root
        ' folder.
        open_folder_node = New TreeNode("New Folder", 0, 1)
        treeFavorites.InsertNode(open_folder_node, treeFavorites.SelectedNode)
        treeFavorites.SelectedNode = open_folder_node
        mFavoritesChanged_bool = True
    End Sub

    Private Sub cmdFavNewNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFavNewNode.Click
        Dim page_title_str As String
        Dim url_str As String
        Dim page_node As TreeNode

        ' The node takes the current transfer's title, or the normalized URL when the title is
        ' empty.
        page_title_str = mTransfer_obj.Title
        url_str = format_index_url(txtUrl.Text)

        ' Len used as a condition: nothing is added when format_index_url rejected the address and
        ' returned "".
        If Len(url_str) Then
            If Len(page_title_str) = 0 Then
                page_title_str = url_str
            End If

            page_node = New TreeNode(page_title_str, 2, 2)
            page_node.Tag = url_str
            treeFavorites.InsertNode(page_node, treeFavorites.SelectedNode)
            treeFavorites.SelectedNode = page_node
            mFavoritesChanged_bool = True
        End If
    End Sub

    Private Sub cmdFavDelNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFavDelNode.Click
        If treeFavorites.SelectedNode IsNot Nothing Then
            treeFavorites.SelectedNode.Remove()
            ' The tree is never left empty, because load_favorites and other code select Nodes(0).
            If treeFavorites.Nodes.Count = 0 Then
                create_favorite_root_foldernode()
            End If
            mFavoritesChanged_bool = True
        End If
    End Sub

    Private Sub TabFavorites_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabFavorites.Leave
        ' Leaving the tab is one of two save points; Closing is the other.
        If mFavoritesChanged_bool Then
            save_favorites()
        End If
    End Sub

    Private Sub create_favorite_root_foldernode()
        Dim root_node As TreeNode

        root_node = New TreeNode("Favorites", 0, 1)
        treeFavorites.Nodes.Insert(0, root_node)
        treeFavorites.SelectedNode = root_node
    End Sub

    Private Sub timAnimateUI_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timAnimateUI.Tick
        ' Cycles the bar from Minimum to Maximum and back as a busy indicator while buffering.
        If proConnecting.Value >= proConnecting.Maximum Then
            proConnecting.Value = proConnecting.Minimum
        Else
            proConnecting.Value += 1
        End If
    End Sub

#End Region '----------------------------------- Non Client Events -----------------------------------


#Region " Network events handling (incoming messages)"

    ''' <summary>
    ''' Raised from the transfer object; Invoke runs process_download_message on the form's thread
    ''' and waits for it, and any failure is logged instead of propagated.
    ''' </summary>
    Private Sub mTransfer_obj_DownloadEvent(ByVal id_event_int As CDownload.DownloadEvents, ByVal text_str As String) Handles mTransfer_obj.DownloadEvent
        Dim delegate_args() As Object = {id_event_int, text_str}

        Try
            Me.Invoke(New ProcessNetWorkMessageType(AddressOf process_download_message), delegate_args)
        Catch ex As System.Exception
            print_status("mTransfer_obj_DownloadEvent: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Maps transfer events to status lines; DISCONNECTED is where a session that ends from the
    ''' network side is torn down.
    ''' </summary>
    Private Sub process_download_message(ByVal id_event_int As Integer, ByVal text_str As String)
        Select Case id_event_int
            Case CDownload.DownloadEvents.CONNECTING
                print_status("connecting (" & text_str & ")")
            Case CDownload.DownloadEvents.CONNECTED
                print_status("connected")
            Case CDownload.DownloadEvents.DISCONNECTED
                print_status("disconnected (" & text_str & ")")
                animate_buffering_progressbar(False)
                ' The ping object lives only for one connection, so it is stopped and dropped
                ' here.
                If (mPing_obj IsNot Nothing) Then
                    mPing_obj.StopPing()
                    mPing_obj = Nothing
                End If
                If (mDemux_obj IsNot Nothing) Then
                    mDemux_obj.StopDemux()
                End If
                clear_broadcast_properties()
                ' Re-enabling Start and disabling Stop is what makes transfer_in_progress False
                ' after a remote disconnect.
                cmdStart.Enabled = True
                cmdStop.Enabled = False
            Case CDownload.DownloadEvents.RECEIVING_DATA
                ' After a cancel the counters keep their last values instead of tracking the
                ' closing transfer.
                If Not mCancelTransfer_bool Then
                    sbpAverageSpeed.Text = mTransfer_obj.StatsAverageSpeed
                    sbpTotalTransfered.Text = mTransfer_obj.StatsTotalTransfered_lng
                End If
            Case CDownload.DownloadEvents.CONNECTION_TIMEOUT
                print_status("synchronization lost (" & text_str & ")")
        End Select
    End Sub


    ''' <summary>
    ''' Same marshalling pattern as the download event, for demuxer buffering state.
    ''' </summary>
    Private Sub mDemux_obj_DemuxEvent(ByVal id_event_int As CDemux.DemuxEvents, ByVal text_str As String) Handles mDemux_obj.DemuxEvent
        Dim delegate_args() As Object = {id_event_int, text_str}

        Try
            Me.Invoke(New ProcessNetWorkMessageType(AddressOf process_Demux_message), delegate_args)
        Catch ex As System.Exception
            print_status(ex.Message)
        End Try
    End Sub

    Private Sub process_Demux_message(ByVal id_event_int As Integer, ByVal text_str As String)
        Select Case id_event_int
            Case CDemux.DemuxEvents.BUFFERING
                print_status("Buffering...")
                animate_buffering_progressbar(True)
            Case CDemux.DemuxEvents.LOW_BUFFER
                print_status("Network congestion, buffering...")
            Case CDemux.DemuxEvents.RUNNING
                print_status("Playing")
                animate_buffering_progressbar(False)
                ' Once images play, the title label is hidden so it no longer covers the picture.
                If mCodecJpg_obj IsNot Nothing Then
                    lblTitle.Visible = False
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Codec events also arrive through Invoke so that drawing into picDisplay happens on the
    ''' form's thread.
    ''' </summary>
    Private Sub mCodecJpg_obj_ICodec_CodecEvent(ByVal id_event_int As CDemux.CodecEvents, ByVal text_str As String) Handles mCodecJpg_obj.CodecEvent
        Dim delegate_args() As Object = {id_event_int, text_str}

        Try
            Me.Invoke(New ProcessNetWorkMessageType(AddressOf process_CodecJpg_message), delegate_args)
        Catch ex As System.Exception
            print_status(ex.Message)
        End Try
    End Sub

    Private Sub process_CodecJpg_message(ByVal id_event_int As Integer, ByVal text_str As String)
        Select Case id_event_int
            Case CDemux.CodecEvents.DATA_AVAILABLE
                ' Output draws the decoded frame into the Display and Caption controls assigned in
                ' start_receiving_data.
                mCodecJpg_obj.Output()
        End Select
    End Sub

    Private Sub mCodecVorbis_obj_CodecEvent(ByVal id_event_int As CDemux.CodecEvents, ByVal text_str As String) Handles mCodecVorbis_obj.CodecEvent
        Dim delegate_args() As Object = {id_event_int, text_str}

        Try
            Me.Invoke(New ProcessNetWorkMessageType(AddressOf process_CodecVorbis_message), delegate_args)
        Catch ex As System.Exception
            print_status(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The Vorbis codec's event text is shown directly after "Playing".
    ''' </summary>
    Private Sub process_CodecVorbis_message(ByVal id_event_int As Integer, ByVal text_str As String)
        Select Case id_event_int
            Case CDemux.CodecEvents.DATA_AVAILABLE
                sbpMessage.Text = "Playing " & text_str
        End Select
    End Sub
#End Region '----------------------------------- Network events handling (incoming messages) -----------------------------------


#Region " Clean UI state"

    ''' <summary>
    ''' Returns title, counters, status labels, scaling buttons and the busy bar to the idle look;
    ''' called in Load and at the start of every session.
    ''' </summary>
    Private Sub reset_gui()
        Me.Text = FORM_TITLE
        sbpAverageSpeed.Text = ""
        sbpTotalTransfered.Text = ""
        clear_UI_protection_status()
        clear_broadcast_properties()
        lblTitle.Visible = False
        ShowImageScalingControls(False)
        animate_buffering_progressbar(False)
    End Sub

    Private Sub print_status(ByVal line_str As String)
        ' Each entry is timestamped and the last item selected so the list scrolls to it; the bare
        ' text also goes to the status bar.
        lstStatus.Items.Add(Now() & vbTab & line_str)
        lstStatus.SelectedIndex = lstStatus.Items.Count - 1
        sbpMessage.Text = line_str
    End Sub

    Private Sub ShowImageScalingControls(ByVal visible_bool As Boolean)
        cmdScale050.Visible = visible_bool
        cmdScale100.Visible = visible_bool
        cmdScale150.Visible = visible_bool
        cmdScale200.Visible = visible_bool
        ShowLogoPlayer()
    End Sub

    ''' <summary>
    ''' The logo shows only if it sits at least 4 pixels below the scaling buttons, or, without
    ''' them, at or below the top of the display group.
    ''' </summary>
    Private Sub ShowLogoPlayer()
        If cmdScale200.Visible Then
            picLogoPlayer.Visible = (picLogoPlayer.Top > (cmdScale200.Top + cmdScale200.Height + 4))
        Else
            picLogoPlayer.Visible = (picLogoPlayer.Top >= grpDisplay.Top)
        End If
    End Sub

    ''' <summary>
    ''' Sizes grpDisplay to frame the image with picDisplay.Left as margin, then sizes the form
    ''' around the group. With picDisplay at Left 8, Top 20 and a 452 x 339 image, the group becomes
    ''' 468 x 367; the form then adds the stored outer margins, but is never narrower than the right
    ''' edge of cmdStop plus the horizontal margin.
    ''' </summary>
    Private Sub fit_form_to_image(ByVal img_width_int As Integer, ByVal img_height_int As Integer)
        Dim volume_area_left_int As Integer
        Dim min_img_width_int As Integer
        Dim min_img_height_int As Integer
        Dim min_window_width_int As Integer
        Dim min_window_height_int As Integer

        ' Setting sizes raises Layout; the flag stops frmMain_Layout from overriding the sizes
        ' chosen here.
        mResizingDisplayArea_bool = True

        With grpDisplay
            volume_area_left_int = picDisplay.Left
            min_img_width_int = 32
            min_img_height_int = picDisplay.Top + 32
            min_window_width_int = img_width_int + 2 * volume_area_left_int
            min_window_height_int = picDisplay.Top + img_height_int + volume_area_left_int

            ' Lower bounds of 32 pixels wide and picDisplay.Top + 32 high keep the group usable
            ' for tiny or zero image sizes.
            If min_window_width_int < min_img_width_int Then
                min_window_width_int = min_img_width_int
            End If
            If min_window_height_int < min_img_height_int Then
                min_window_height_int = min_img_height_int
            End If
            .Width = min_window_width_int
            .Height = min_window_height_int

            ' The variable is reused here as the smallest form width that keeps the toolbar
            ' buttons visible.
            min_img_width_int = cmdStop.Left + cmdStop.Width + mOuter_horizontal_delta_int
            min_window_width_int = .Left + .Width + mOuter_horizontal_delta_int
            min_window_height_int = .Top + .Height + mOuter_vertical_delta_int
            If min_window_width_int < min_img_width_int Then
                min_window_width_int = min_img_width_int
            End If
            Me.Width = min_window_width_int
            Me.Height = min_window_height_int
        End With

        mResizingDisplayArea_bool = False
    End Sub

    ''' <summary>
    ''' Inverse of fit_form_to_image: the group fills the form minus the margins measured in Load.
    ''' </summary>
    Private Sub fit_display_area_to_form()
        With grpDisplay
            .Width = Me.Width - .Left - mOuter_horizontal_delta_int
            .Height = Me.Height - .Top - mOuter_vertical_delta_int
        End With
    End Sub

    Private Sub set_UI_Playback_Mp3(ByVal enabled_bool As Boolean)
        ' The Boolean in Tag is the single record of the mute state, read by
        ' is_audio_playback_enabled.
        cmdMute.Tag = enabled_bool

        If enabled_bool Then
            cmdMute.Image = ImageList16.Images(0)
        Else
            cmdMute.Image = ImageList16.Images(1)
        End If
    End Sub

    Private Sub set_UI_Volume_Mp3(ByVal volume_int As Integer)
        trkVolume.Value = volume_int
    End Sub

    Private Sub clear_UI_protection_status()
        picProtected.Visible = False
    End Sub

    Private Sub set_UI_protection_status()
        ' The lock icon shows only while a transfer runs and the transfer reports encryption.
        picProtected.Visible = is_session_encrypted()
    End Sub

    Private Sub clear_broadcast_properties()
        lblStatusImgStatus.Text = "none"
        lblStatusImgBandwidth.Text = ""
        lblStatusImgQuality.Text = ""
        lblStatusImgSize.Text = ""
        lblStatusAudioStatus.Text = "none"
        lblStatusAudioBandwidth.Text = ""
        lblStatusAudioSampling.Text = ""
    End Sub

    ''' <summary>
    ''' Shows image and audio stream properties for whichever codecs exist; a failed stream lookup
    ''' is caught and shown as "not found".
    ''' </summary>
    Private Sub display_broadcast_properties()
        clear_broadcast_properties()

        If mCodecJpg_obj IsNot Nothing Then
            Try
                With CType(mTransfer_obj.Streams(JPG_MEDIA_TYPE), CStreamIndex.StreamInfo)
                    lblStatusImgStatus.Text = ""
                    lblStatusImgBandwidth.Text = Trim(Str(.bandwidth_sng))
                    lblStatusImgQuality.Text = Trim(Str(.quality_sng))
                    ' Str puts a leading space before positive numbers, so 320 and 240 display as
                    ' "320 x 240".
                    lblStatusImgSize.Text = Trim(Str(.width_int)) & " x" & Str(.height_int)
                End With
            Catch ex As System.Exception
                lblStatusImgStatus.Text = "not found"
                print_status("display_broadcast_properties() could not retrieve images stream properties")
            End Try
        End If


        If mCodecVorbis_obj IsNot Nothing Then
            Try
                With CType(mTransfer_obj.Streams(VORBIS_MEDIA_TYPE), CStreamIndex.StreamInfo)
                    lblStatusAudioStatus.Text = ""
                    lblStatusAudioBandwidth.Text = Trim(Str(.bandwidth_sng))
                    lblStatusAudioSampling.Text = Trim(Str(.sampling_rate_int))
                End With
            Catch ex As System.Exception
                lblStatusAudioStatus.Text = "not found"
                print_status("display_broadcast_properties() could not retrieve audio stream properties")
            End Try
        End If
    End Sub

    Private Sub animate_buffering_progressbar(ByVal animate_bool As Boolean)
        If animate_bool Then
            proConnecting.Value = proConnecting.Minimum
            ' Places the busy bar one bar height below the title label before it starts cycling.
            proConnecting.Top = lblTitle.Top + lblTitle.Height + proConnecting.Height
        End If
        timAnimateUI.Enabled = animate_bool
        proConnecting.Visible = animate_bool
    End Sub

#End Region '----------------------------------- Resetable GUI -----------------------------------


#Region " Settings load & save"

    ''' <summary>
    ''' The "Initialized" flag, written by save_settings, tells a first run from later ones; on a
    ''' first run playback is enabled and the volume set to 50.
    ''' </summary>
    Private Function load_settings() As Boolean
        Dim playback_mp3_bool As Boolean
        Dim volume_int As Integer

        ' Settings are read into the text boxes once; window size is read later in Load from the
        ' same object.
        mSettings_obj = New CSettings(True)
        mSettings_obj.Load()

        txtAboutInstallationCode.Text = mSettings_obj.Item("InstallationCode")
        txtUrl.Text = mSettings_obj.Item("Url")
        txtHttpUser.Text = mSettings_obj.Item("HttpUser")
        txtHttpPassword.Text = mSettings_obj.Item("HttpPassword")
        txtSessionKey.Text = mSettings_obj.Item("SessionKey")

        If Val(mSettings_obj.Item("Initialized")) = 1 Then
            playback_mp3_bool = (mSettings_obj.Item("chkPlayMp3") = "1")
            set_UI_Playback_Mp3(playback_mp3_bool)
            volume_int = Val(mSettings_obj.Item("trkVolume"))
            set_UI_Volume_Mp3(volume_int)
        Else
            playback_mp3_bool = True
            set_UI_Playback_Mp3(playback_mp3_bool)
            volume_int = 50
            set_UI_Volume_Mp3(volume_int)
        End If

        Return True
    End Function


    Private Function save_settings() As Boolean
        mSettings_obj.Item("Initialized") = "1"
        mSettings_obj.Item("InstallationCode") = txtAboutInstallationCode.Text
        ' Size is stored only in the Normal state, so minimized or maximized dimensions never
        ' become the next startup size.
        If (Me.WindowState = FormWindowState.Normal) Then
            mSettings_obj.Item("frmMain.Width") = Me.Width
            mSettings_obj.Item("frmMain.Height") = Me.Height
        End If
        mSettings_obj.Item("Url") = txtUrl.Text.Trim
        mSettings_obj.Item("HttpUser") = txtHttpUser.Text.Trim
        mSettings_obj.Item("HttpPassword") = txtHttpPassword.Text.Trim
        mSettings_obj.Item("SessionKey") = txtSessionKey.Text.Trim

        mSettings_obj.Item("chkPlayMp3") = IIf(is_audio_playback_enabled(), "1", "0")
        ' Str plus Trim gives the plain number text that Val reads back in load_settings.
        mSettings_obj.Item("trkVolume") = Trim(Str(trkVolume.Value))

        mSettings_obj.Save()
        Return True
    End Function

    ''' <summary>
    ''' The favorites file sits next to the executable and is named after the entry assembly with a
    ''' .fav extension.
    ''' </summary>
    Private Sub load_favorites()
        Dim file_path_str As String

        file_path_str = AppDomain.CurrentDomain.BaseDirectory
        file_path_str &= System.Reflection.Assembly.GetEntryAssembly.GetName.Name & ".fav"
        Try
            treeFavorites.LoadFromXml(file_path_str)
        Catch ex As System.Exception
            create_favorite_root_foldernode()
        End Try
        ' Selecting Nodes(0) expects at least one node, which the fallback above provides.
        treeFavorites.SelectedNode = treeFavorites.Nodes(0)
    End Sub

    Private Sub save_favorites()
        Dim file_path_str As String

        ' The flag is cleared only after a successful write, so a failed save is retried at the
        ' next save point.
        If mFavoritesChanged_bool Then
            file_path_str = AppDomain.CurrentDomain.BaseDirectory
            file_path_str &= System.Reflection.Assembly.GetEntryAssembly.GetName.Name & ".fav"
            Try
                treeFavorites.SaveToXml(file_path_str)
                mFavoritesChanged_bool = False
            Catch ex As System.Exception
                print_status("save_favorites() failed: " & ex.Message)
            End Try
        End If
    End Sub

#End Region '-------------------------------------- Settings load & save --------------------------------------


#Region " Transferring session"

    ''' <summary>
    ''' Returns True only when connect succeeds and the demuxer starts; the title, codecs, broadcast
    ''' properties and lock icon are set up only on that path.
    ''' </summary>
    Private Function start_receiving_data() As Boolean
        Dim rval_bool As Boolean

        rval_bool = False
        If Not transfer_in_progress Then
            Me.Cursor = Cursors.WaitCursor
            ' cmdStop is enabled before connecting, so transfer_in_progress reads True for the
            ' whole attempt and a second start is refused.
            cmdStart.Enabled = False
            cmdStop.Enabled = True

            reset_gui()
            mCancelTransfer_bool = False
            If connect(txtUrl.Text) Then
                Me.Text = FORM_TITLE & " " & mTransfer_obj.Title
                picDisplay.Image = Nothing
                If Len(mTransfer_obj.Title) > 0 Then
                    lblTitle.Text = mTransfer_obj.Title
                Else
                    lblTitle.Text = txtUrl.Text
                End If
                lblTitle.Visible = True

                'try to create one codec per stream
                mDemux_obj = New CDemux(mTransfer_obj)
                If mDemux_obj.StartDemux Then
                    ' Codec returns Nothing when the session has no stream of that type, so each
                    ' branch handles a session without pictures or without sound.
                    mCodecJpg_obj = mDemux_obj.Codec(JPG_MEDIA_TYPE)
                    If mCodecJpg_obj IsNot Nothing Then
                        With lblCaption
                            .BackColor = Color.AliceBlue
                        End With
                        With CType(mCodecJpg_obj, CodecJpg)
                            .Display = picDisplay
                            .Caption = lblCaption
                        End With

                        ShowImageScalingControls(True)
                    Else
                        picDisplay.Image = Nothing
                        lblCaption.Text = ""
                        picDisplay.BackColor = Color.Transparent
                        lblCaption.BackColor = Color.Transparent
                        ShowImageScalingControls(False)
                    End If

                    mCodecVorbis_obj = mDemux_obj.Codec(VORBIS_MEDIA_TYPE)
                    If mCodecVorbis_obj IsNot Nothing Then
                        ' Applies the current mute and volume to the new audio codec and starts it
                        ' paused if playback is disabled.
                        enable_audio_playback(is_audio_playback_enabled())
                        mCodecVorbis_obj.PlaybackPaused = Not is_audio_playback_enabled()
                    End If

                    rval_bool = True
                Else
                    print_status(mDemux_obj.ErrorStr)
                    ' On demux failure the transfer is closed; the button state is left to the
                    ' DISCONNECTED handling.
                    mTransfer_obj.Quit()
                End If
            Else
                ' Restoring the buttons here is what ends the session state after a failed
                ' connect.
                cmdStart.Enabled = True
                cmdStop.Enabled = False
            End If

            If rval_bool Then
                display_broadcast_properties()
                set_UI_protection_status()
            End If
            Me.Cursor = Cursors.Arrow
        End If

        Return rval_bool
    End Function

    ''' <summary>
    ''' Does nothing when no transfer runs; cmdStop is disabled first so the session counts as
    ''' stopped while disconnect runs.
    ''' </summary>
    Private Sub stop_receiving_data()
        If transfer_in_progress Then
            Me.Cursor = Cursors.WaitCursor
            cmdStop.Enabled = False
            print_status("disconnecting...")
            disconnect()
            Me.Cursor = Cursors.Arrow
        End If
    End Sub

    ''' <summary>
    ''' Builds host details from the normalized index URL, connects, and, when the server names a
    ''' ping URL, reports the connection attempt and lets the ping reply accept or refuse it.
    ''' </summary>
    Private Function connect(ByVal url_str As String) As Boolean
        Dim host As CDownload.HostInfo = Nothing
        Dim url_full_str As String
        Dim success_bool As Boolean = False

        url_full_str = format_index_url(url_str)
        If Len(url_full_str) Then
            Dim protocol_str As String = ""
            Dim path_items() As String
            ' format_index_url already validated the address, so parse_url's result is not checked
            ' and path_items(0) is the host part.
            parse_url(url_full_str, protocol_str, path_items)
            host.hostname_str = path_items(0)
            host.usr_str = txtHttpUser.Text.Trim
            host.pwd_str = txtHttpPassword.Text.Trim
            host.index_url_str = url_full_str
            success_bool = True
        End If

        If success_bool Then
            mTransfer_obj.MaxDownloadRetries = 4
            mTransfer_obj.EncryptionKey = txtSessionKey.Text
            success_bool = mTransfer_obj.Connect(host, GENERAL_TIMEOUT)

            ' Ping reporting happens even when Connect failed, so that outcome is reported with
            ' CONNECTION_FAILED.
            If Len(mTransfer_obj.PingUrl) > 0 Then
                mPing_obj = New CPing
                With mPing_obj
                    .ClientInstallationCode = txtAboutInstallationCode.Text
                    .PingURL = mTransfer_obj.PingUrl
                    .ServerInstallationCode = Me.mTransfer_obj.ServerInstallationCode
                    .ServerURL = host.index_url_str
                    If success_bool Then
                        .ServerTitle = Me.mTransfer_obj.Title
                        .ServerSpeed = Me.mTransfer_obj.DownloadSpeed
                        .ServerCrypted = Me.mTransfer_obj.Encryption
                        .ServerStreams = Me.mTransfer_obj.Streams
                        .Status = CPing.PING_STATUS.CONNECTION_REQUEST
                        .Ping()
                        ' A refusal from the ping reply turns a successful network connect into a
                        ' failure and closes the transfer.
                        If .ConnectionAccepted Then
                            .Status = CPing.PING_STATUS.CONNECTED
                        Else
                            print_status("connection refused: " & .ErrorStr)
                            mTransfer_obj.Quit()
                            success_bool = False
                        End If
                    Else
                        .Status = CPing.PING_STATUS.CONNECTION_FAILED
                        .Ping()
                        mPing_obj = Nothing
                    End If
                End With
            End If
        Else
            print_status("invalid or missing URL")
        End If

        Return success_bool
    End Function

    ''' <summary>
    ''' Raises the cancel flag before stopping the demuxer and transfer so events raised during
    ''' shutdown skip stats updates; it expects mDemux_obj to be set.
    ''' </summary>
    Private Sub disconnect()
        mCancelTransfer_bool = True
        mDemux_obj.StopDemux()
        mTransfer_obj.Quit()
    End Sub
#End Region '-------------------------------------- Transferring session --------------------------------------


#Region " Codecs Control"

    Private ReadOnly Property transfer_in_progress() As Boolean
        Get
            ' Stop being enabled is the only record of an active session.
            Return (cmdStop.Enabled)
        End Get
    End Property

    ''' <summary>
    ''' Sets the volume only when enabling, then mutes or unmutes; without an audio codec nothing
    ''' happens.
    ''' </summary>
    Private Sub enable_audio_playback(ByVal enabled_bool As Boolean)
        If mCodecVorbis_obj IsNot Nothing Then
            With CType(mCodecVorbis_obj, CodecVorbis)
                If enabled_bool Then
                    .PlaybackVolume = trkVolume.Value
                End If
                .Mute = Not enabled_bool
            End With
        End If
    End Sub

    Private Function is_audio_playback_enabled() As Boolean
        ' Returns the Boolean stored by set_UI_Playback_Mp3, which load_settings always calls at
        ' startup.
        Return cmdMute.Tag
    End Function

    Private Function is_session_encrypted() As Boolean
        ' IIf evaluates both branches, so mTransfer_obj.Encryption is read even when no transfer
        ' runs; only the result is discarded.
        Return IIf(transfer_in_progress, mTransfer_obj.Encryption, False)
    End Function

#End Region '----------------------------------- Codecs Control -----------------------------------

#Region " Helper Methods"

    Private Function format_index_url(ByVal url_str As String) As String
        Dim url_full_str As String
        Dim position_int As Integer
        Dim path_items() As String

        url_full_str = url_str.Trim
        If Len(url_full_str) Then
            position_int = InStr(url_full_str, "://")
            If position_int > 0 Then
                url_full_str = Mid(url_full_str, position_int + Len("://"))
            End If
            url_full_str = "http" & "://" & url_full_str

            If parse_url(url_full_str, "", path_items) Then
                If Not url_full_str.EndsWith(INDEX_FILE_NAME) Then
                    ' Requiring more than one path item keeps a bare host such as "host.com" from
                    ' being treated as a page name.
                    If path_items.Length > 1 Then
                        Dim address_last_str As String
                        Dim extension_str As String
                        address_last_str = path_items(UBound(path_items))
                        position_int = InStrRev(address_last_str, ".")
                        If position_int > 0 Then
                            extension_str = Mid(address_last_str, position_int + 1)
                            ' The extension plus a comma is searched in the list without regard to
                            ' case, so htm, html and xml pages are replaced by the index file in
                            ' their folder.
                            If InStr("htm, html, xml,", extension_str & ",", CompareMethod.Text) > 0 Then
                                url_full_str = Strings.Left(url_full_str, InStrRev(url_full_str, "/"))
                            End If
                        End If
                    End If
                    If Not url_full_str.EndsWith("/") Then
                        url_full_str &= "/"
                    End If
                    url_full_str &= INDEX_FILE_NAME
                End If
            Else
                url_full_str = ""
            End If
        End If
        Return url_full_str
    End Function

    Private Function parse_url(ByVal url_str As String, ByRef out_protocol_str As String, ByRef out_path_items() As String) As Boolean
        Dim position_int As Integer
        Dim success_bool As Boolean

        success_bool = False
        url_str = Trim(url_str)
        ' The length check keeps the trimming from running on very short strings.
        Do While Len(url_str) > 4 And url_str.EndsWith("/")
            url_str = Strings.Left(url_str, Len(url_str) - 1)
        Loop

        If Len(url_str) > 4 Then
            position_int = InStr(url_str, "://")
            If position_int > 1 And Len(url_str) > position_int + 3 Then
                out_protocol_str = Strings.Left(url_str, position_int - 1)
                out_path_items = Split(Mid(url_str, position_int + 3), "/")
                success_bool = True
            End If
        End If

        Return success_bool
    End Function

#End Region '----------------------------------- Helper methods --------------------------------

End Class
