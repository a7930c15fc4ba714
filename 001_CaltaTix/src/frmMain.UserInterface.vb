' Drives the main window of a broadcast client: it reacts to user input, mirrors the server
' object's state in the controls, and moves settings between the controls and CPreset. Events from
' mServer_obj are marshalled onto the UI thread and dispatched in process_server_event. That
' dispatcher calls the state setters (idle, connecting, connected, stopping) and the icon setters.
' Several controls keep Boolean state in their Tag: cmdPlayMp3, cmdAudioRecord, picOnline and
' picBandwidthAlert. Other handlers read that state back. Settings are loaded from a file or a
' numbered preset, falling back to defaults, then matched against the preset list; save_settings
' copies the same fields back into a CPreset.
Imports DSoundLib
Imports System.IO
Imports CaltaTix.CommonServer

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " LOAD and UNLOAD"

    Private Sub timRefreshUI_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timRefreshUI.Tick
        ' The Static counter survives between ticks and adds up timer intervals, so the transfer
        ' total is updated about once per second whatever the interval is. For example, with a 250
        ' ms interval the fourth tick reaches 1000.
        Static ms_elapsed_long As Long = 0

        'refresh bandwidth and total transfered on second OnTick
        ms_elapsed_long = ms_elapsed_long + timRefreshUI.Interval
        ' Any time past 1000 ms is dropped when the counter goes back to zero. With a 300 ms
        ' interval the update happens at 1200 ms, so the one-second step drifts.
        If ms_elapsed_long >= 1000 Then
            'refresh total bytes transfered
            Dim speed_sng As Single = mServer_obj.StatsAverageSpeed

            If speed_sng > 0 Then
                ' The label text is the running total itself: it is read back, increased by speed
                ' divided by 8, and written again. A speed of 80 adds 10. Int truncates, so any
                ' speed below 8 adds nothing.
                set_UI_TotalTransfered(get_UI_TotalTransfered() + CInt(Int(speed_sng / 8)))
            End If

            'reset time counter
            ms_elapsed_long = 0
        End If

        'refresh audio levels
        If is_audio_broadcast_enabled() Then
            ' Index 0 holds the left level and index 1 the right, matching the order of the
            ' GetLevels arguments.
            Dim audio_levels_sng(1) As Single

            mServer_obj.GetLevels(audio_levels_sng(0), audio_levels_sng(1))

            ' The level is treated as a fraction of the meter's full scale. With LevelMax 100, a
            ' level of 0.5 shows as 50.
            VuLeft.Level = CInt(VuLeft.LevelMax * audio_levels_sng(0))
            VuRight.Level = CInt(VuRight.LevelMax * audio_levels_sng(1))
        End If
    End Sub

    Private Sub mnuHelpAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpAbout.Click
        Dim frm As New frmAbout

        'display correct version
        With frm
            ' Edition and title must be set before ShowDialog because the dialog is modal.
            .CodeEdition = CODE_EDITION
            .FormTitle = FORM_TITLE
            .ShowDialog()
        End With
    End Sub

    Private Sub mnuHelpWebFAQ_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpWebFAQ.Click
        Process.Start(FAQ_URL)
    End Sub

    Private Sub mnuHelpWebHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelpWebHelp.Click
        Process.Start(HELP_URL)
    End Sub

    Private Sub cmdTimerReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerReset.Click
        ClockTimer.Reset()
    End Sub

    Private Sub cmdTimerStartStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdTimerStartStop.Click
        ' Acts as a toggle. A running clock is stopped; a stopped clock is restarted with
        ' ChangeTime on its current value, the same call set_UI_online_status makes when it
        ' resumes the transmit clock.
        With ClockTimer
            If .Counting Then
                .StopWatchStop()
            Else
                .ChangeTime(.Value)
            End If
        End With
    End Sub

    Private Sub cmdXmitReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdXmitReset.Click
        ClockXmit.Reset()
        ' After a reset the transmit clock runs again only while connected. Otherwise it stays
        ' stopped until set_UI_online_status(True) resumes it.
        If is_connected() Then
            ClockXmit.StopWatchStart()
        End If
    End Sub

    Private Sub timClocks_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timClocks.Tick
        'refresh clocks display
        ClockLocal.ShowTime()
        ' All clock displays are repainted only here, so they freeze if timClocks is disabled.
        ClockXmit.ShowTime()
        ClockTimer.ShowTime()
        clockAudioRecord.ShowTime()
    End Sub

#End Region

#Region " USER INPUTS: MP3 + JPG "

    Private Sub cmdPlayMp3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPlayMp3.Click
        'toggle playback state stored in TAG
        set_UI_playback_Mp3(Not CBool(cmdPlayMp3.Tag))
        ' The new state was just stored in cmdPlayMp3.Tag. An unset Tag converts to False, so the
        ' first click turns playback on. The server hears about it only when audio broadcast is
        ' enabled; otherwise just the icon changes and the caption is cleared.
        If is_audio_broadcast_enabled() Then
            mServer_obj.AudioPlayback_bool = CBool(cmdPlayMp3.Tag)
        Else
            lblMp3Caption.Text = ""
        End If
    End Sub

    Private Sub trkPlaybackLevel_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkPlaybackLevel.Scroll
        Dim level_trk As TrackBar = CType(sender, TrackBar)

        ' Assigning the value again goes through the same setter used when loading settings. The
        ' server level is sent only when audio broadcast is enabled.
        set_UI_Volume_Mp3(level_trk.Value)
        If is_audio_broadcast_enabled() Then
            mServer_obj.AudioPlaybackLevel_int = trkPlaybackLevel.Value
        End If
    End Sub

    Private Sub trkPlaybackLevel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkPlaybackLevel.ValueChanged
        ' ValueChanged fires for both user scrolls and programmatic assignments, so the text box
        ' also follows values loaded from settings.
        txtPlaybackLevel.Text = CStr(trkPlaybackLevel.Value)
    End Sub

    Private Sub trkInputLevel_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkInputLevel.Scroll
        ' The input level goes to the server only for the LIVE source. With any other source the
        ' trackbar moves without any effect on the server.
        If mAudioSource_int = AudioSources.LIVE Then
            mServer_obj.LiveAudioInputLevel_int = trkInputLevel.Value
        End If
    End Sub

    Private Sub trkInputLevel_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkInputLevel.ValueChanged
        txtInputLevel.Text = CStr(trkInputLevel.Value)
    End Sub

    Private Sub txtMp3Speed_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMp3Speed.LostFocus
        ' Val reads the leading number and yields 0 for non-numeric text, which the clamp then
        ' raises to the minimum. CInt rounds half to even, so "12.5" becomes 12 and "12.7" becomes
        ' 13.
        Dim speed_int As Integer = CInt(Val(txtMp3Speed.Text))

        'keep audio bandwidth within limits
        If speed_int < MIN_AUDIO_BANDWIDTH Then
            speed_int = MIN_AUDIO_BANDWIDTH
        ElseIf speed_int > MAX_AUDIO_BANDWIDTH Then
            speed_int = MAX_AUDIO_BANDWIDTH
        End If
        txtMp3Speed.Text = CStr(speed_int)
    End Sub

    Private Sub chkJpg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkJpg.CheckedChanged
        ' Re-enables or disables the image input group according to is_image_broadcast_enabled.
        set_UI_Input_Jpg()
    End Sub

    Private Sub cmdJpgFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdJpgFolder.Click
        Dim dlg As New FolderBrowserDialog
        Dim folder_str As String = txtJpgFolder.Text.Trim

        With dlg
            .RootFolder = Environment.SpecialFolder.Desktop
            .Description = "Send images from folder:"
            .ShowNewFolderButton = False
            ' An existing folder is preselected so the browser opens on it.
            If Len(folder_str) > 0 Then
                .SelectedPath = folder_str
            End If
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                txtJpgFolder.Text = .SelectedPath
            End If
            ' Runs whether or not the user confirmed. After a cancel, SelectedPath still holds the
            ' preselected folder, so the checkbox stays checked if a folder was already set. It is
            ' unchecked only when nothing was ever chosen.
            chkJpg.Checked = Len(.SelectedPath) > 0
        End With
    End Sub

    Private Sub cmdReloadJpg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReloadJpg.Click
        Dim msg_str As String

        ' Reloading happens only while a transfer is running with image broadcast enabled;
        ' otherwise the click does nothing. The folder and recursion options are pushed to the
        ' server before ReloadImageFolder so that it uses the values currently in the controls.
        If transfer_in_progress AndAlso is_image_broadcast_enabled() Then
            With mServer_obj
                .ImageFolder_str = Trim(txtJpgFolder.Text)
                .RecurseImageFolder_bool = chkRecurseJpg.Checked
                ' On failure, the message returned in msg_str is printed instead of the file
                ' count.
                If .ReloadImageFolder(msg_str) Then
                    print_status("Images folder reloaded: " + CStr(.ImageFilesCount) + " files in " + .ImageFolder_str)
                Else
                    print_status(msg_str)
                End If
            End With
        End If
    End Sub

    Private Sub chkDisplayJpg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDisplayJpg.CheckedChanged
        If Not chkDisplayJpg.Checked Then
            'clear image display
            CommonServer.ShowResizedImage(picGenImage, "")
            lblJpgCaption.Text = ""
        End If
    End Sub

#End Region

#Region " SERVER EVENTS "

    ''' <summary>
    ''' Invoke is synchronous, so the raising thread waits until process_server_event has finished
    ''' on the UI thread. The argument array must follow the ProcessEvent order: event id, then
    ''' message.
    ''' </summary>
    Private Sub mServer_obj_ServerEvent(ByVal id_event_int As CServer.ServerEvents, ByVal msg_str As String) Handles mServer_obj.ServerEvent
        Dim args_obj() As Object

        'marshal event to UI thread
        args_obj = New Object() {id_event_int, msg_str}
        Me.Invoke(New ProcessEvent(AddressOf process_server_event), args_obj)
    End Sub

    Private Sub process_server_event(ByVal id_event_int As CServer.ServerEvents, ByVal msg_str As String)
        Select Case id_event_int
            Case CServer.ServerEvents.AUDIO_FILE
                ' For AUDIO_FILE the message is a file path, and only the file name is shown.
                lblMp3Caption.Text = Path.GetFileName(msg_str)

            Case CServer.ServerEvents.AUDIO_LIVE
                lblMp3Caption.Text = "LIVE"

            Case CServer.ServerEvents.AUDIO_SYNTH
                lblMp3Caption.Text = "TUNE"

            Case CServer.ServerEvents.AUDIO_RECORD_OFF
                set_UI_recording(False)

            Case CServer.ServerEvents.AUDIO_RECORD_ON
                set_UI_recording(True)

            ' Going online lights the ready icon if READY was already received, and it resumes the
            ' transmit clock. timRefreshUI starts here and stops on STOPPED, so statistics and VU
            ' meters refresh only between those events.
            Case CServer.ServerEvents.CONNECTED
                set_UI_online_status(True)
                set_UI_Connected()
                print_status(msg_str)
                timRefreshUI.Enabled = True

            Case CServer.ServerEvents.CONNECTING
                set_UI_online_status(False)
                set_UI_Connecting()
                print_status(msg_str)

            ' Unlike DISCONNECTED, a lost connection does not call set_UI_Idle, so the menus stay
            ' as they were while connected.
            Case CServer.ServerEvents.CONNECTION_LOST
                set_UI_online_status(False)
                print_status(msg_str)

            Case CServer.ServerEvents.DISCONNECTED
                set_UI_online_status(False)
                print_status(msg_str)
                set_UI_Idle()

            Case CServer.ServerEvents.LOW_SPEED
                ' Stores True in picBandwidthAlert.Tag, which the READY case checks to keep the
                ' ready icon off.
                set_UI_LinkAlert(True)
                set_UI_broadcast_status(False)
                print_status(msg_str)

            Case CServer.ServerEvents.NORMAL_SPEED
                set_UI_LinkAlert(False)
                ' After a slow period the ready icon comes back only if the server has already
                ' reported READY.
                If mReceivedServerEventREADY_bool Then
                    set_UI_broadcast_status(True)
                End If
                print_status(msg_str)

            Case CServer.ServerEvents.IMAGE_FILE
                If chkDisplayJpg.Checked Then
                    'message format: path|caption
                    Dim image_info_str() As String = Split(msg_str, CodecJpg.INFO_FIELD_SEPARATOR)
                    If Not CommonServer.ShowResizedImage(picGenImage, image_info_str(0)) Then
                        print_status("invalid image file " + Path.GetFileName(image_info_str(0)))
                    End If
                    lblJpgCaption.Text = image_info_str(1)
                End If

            Case CServer.ServerEvents.IMAGE_SIZE
                ' The message is a size ratio that Val parses with a period as decimal point. For
                ' example, "0.42" sets the meter to 42.
                Dim size_ratio_dbl As Double = Val(msg_str)
                ImageMeter.Level = CInt(100 * size_ratio_dbl)

            Case CServer.ServerEvents.READY
                mReceivedServerEventREADY_bool = True
                ' The ready icon lights only if no link alert is active. An unset Tag converts to
                ' False, so the icon lights when no alert was ever raised.
                set_UI_broadcast_status(Not CBool(picBandwidthAlert.Tag))

            Case CServer.ServerEvents.SENDING_FILE
                set_UI_bandwidth(True)
                ' The message carries a number that replaces the displayed total rather than
                ' adding to it.
                set_UI_TotalTransfered(CLng(msg_str))

            Case CServer.ServerEvents.STATUS_MESSAGE
                print_status(msg_str)

            Case CServer.ServerEvents.STOPPED
                set_UI_Idle()
                timRefreshUI.Enabled = False
                ' The exit check comes after the UI is reset, so a close requested earlier
                ' completes once the server reports it has stopped.
                If mServer_obj.ExitRequest Then
                    Me.Close()
                End If

            Case CServer.ServerEvents.STOPPING
                set_UI_Stopping()
                print_status(msg_str)
        End Select
    End Sub

#End Region

#Region " ENCRYPTION "

    Private Sub cmdGenKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdGenKey.Click
        ' A new GUID string becomes the session key. The colour and tooltip are recomputed from
        ' is_session_encrypted.
        txtSessionKey.Text = Guid.NewGuid.ToString()
        set_UI_encryption_status()
    End Sub

    Private Sub enable_security_feature(ByVal enabled_bool As Boolean)
        ' The key box and its two buttons are always switched together; set_UI_Input_Security
        ' turns the same three off.
        txtSessionKey.Enabled = enabled_bool
        cmdSecurityClear.Enabled = enabled_bool
        cmdGenKey.Enabled = enabled_bool
    End Sub

    Private Sub set_UI_encryption_status()
        If is_session_encrypted() Then
            ' Salmon marks an encrypted session and beige an unencrypted one, and the tooltip says
            ' the same in words.
            txtSessionKey.BackColor = Color.Salmon
            Me.ToolTip1.SetToolTip(txtSessionKey, "This broadcast is encrypted")
        Else
            txtSessionKey.BackColor = Color.Beige
            Me.ToolTip1.SetToolTip(txtSessionKey, "This broadcast is not encrypted")
        End If
    End Sub

    Private Sub cmdSecurityClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdSecurityClear.Click
        txtSessionKey.Text = ""
        set_UI_encryption_status()
    End Sub

    Private Sub txtSessionKey_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSessionKey.LostFocus
        set_UI_encryption_status()
    End Sub

#End Region

#Region " USER INTERFACE: IDLE, CONNECTING, CONNECTED, STOPPING "

    Private Sub set_UI_Idle()
        'application idle: not connected, not broadcasting
        Me.Text = FORM_TITLE
        ' Start is enabled and Stop disabled, the reverse of set_UI_Connecting and
        ' set_UI_Connected.
        Me.Cursor = Cursors.Arrow
        Me.mnuCommandStart.Enabled = True
        Me.mnuCommandStop.Enabled = False

        'set UI for broadcast mode
        set_UI_Input_Jpg()
        ' The security inputs are disabled every time the application returns to idle.
        Me.set_UI_Input_Security()
        Me.set_UI_encryption_status()

        'marqueurs
        Me.VuLeft.Level = 0
        Me.VuRight.Level = 0
        Me.ImageMeter.Level = 0

        'affichage etat presse
        Me.lblMp3Caption.Text = ""

        'compteur bytes passes
        set_UI_TotalTransfered(0)
        Me.lblAverageSpeed.Text = ""
    End Sub

    Private Sub set_UI_Connecting()
        ' While connecting, the title shows the management title instead of a settings file name.
        Me.Text = FORM_TITLE + " " + mManager_obj.IdxTitle
        Me.Cursor = Cursors.WaitCursor
        Me.mnuCommandStart.Enabled = False
        Me.mnuCommandStop.Enabled = True
        ' Passing False clears the speed label and the link alert.
        set_UI_bandwidth(False)
        set_UI_broadcast_status(False)
    End Sub

    Private Sub set_UI_Connected()
        Me.Cursor = Cursors.Arrow
        mnuCommandStart.Enabled = False
        mnuCommandStop.Enabled = True
    End Sub

    Private Sub set_UI_Stopping()
        ' Both menu commands stay disabled until STOPPED calls set_UI_Idle, which re-enables
        ' Start.
        Me.mnuCommandStart.Enabled = False
        Me.mnuCommandStop.Enabled = False
        Me.Cursor = Cursors.WaitCursor
    End Sub

#End Region

#Region " USER INTERFACE: SECTIONS JPG + MP3 + SECURITY "

    Private Sub set_UI_Input_Jpg()
        ' One flag enables or disables every image control, so they never differ from each other.
        Dim enabled_bool As Boolean = is_image_broadcast_enabled()

        'images group
        Me.txtJpgFolder.Enabled = enabled_bool
        Me.txtJpgTiming.Enabled = enabled_bool
        Me.txtJpgQuality.Enabled = enabled_bool
        Me.txtJpgWidth.Enabled = enabled_bool
        Me.txtJpgHeight.Enabled = enabled_bool
        Me.txtJpgSpeed.Enabled = enabled_bool

        Me.cmdJpgFolder.Enabled = enabled_bool
        Me.cmdReloadJpg.Enabled = enabled_bool
        Me.chkDisplayJpg.Enabled = enabled_bool
    End Sub

    Private Sub set_UI_Input_Mp3(ByVal audio_source_int As AudioSources)
        Select Case audio_source_int
            Case AudioSources.MUTE
                Me.grpAudioSrcFiles.Enabled = False
                Me.grpAudioSrcLive.Enabled = False
                Me.grpAudioLevels.Enabled = False

            ' A live source forces local playback off and shows the speaker-off icon.
            Case AudioSources.LIVE
                Me.grpAudioSrcFiles.Enabled = False
                Me.grpAudioSrcLive.Enabled = True
                Me.grpAudioLevels.Enabled = True
                'disable audio playback
                set_UI_playback_Mp3(False)

            Case AudioSources.FILES
                Me.grpAudioSrcFiles.Enabled = True
                Me.grpAudioSrcLive.Enabled = False
                Me.grpAudioLevels.Enabled = True

            Case AudioSources.SYNTH
                Me.grpAudioSrcFiles.Enabled = False
                Me.grpAudioSrcLive.Enabled = False
                Me.grpAudioLevels.Enabled = True
        End Select
    End Sub

    Private Sub set_UI_Input_Security()
        'disable security inputs
        Me.txtSessionKey.Enabled = False
        Me.cmdGenKey.Enabled = False
        Me.cmdSecurityClear.Enabled = False
    End Sub

    Private Sub set_UI_playback_Mp3(ByVal enabled_bool As Boolean)
        'initialise ou change etat a partir de cmdPlayMp3 TAG
        Me.cmdPlayMp3.Tag = enabled_bool
        If enabled_bool Then
            Me.cmdPlayMp3.Image = My.Resources.speaker_16
        Else
            Me.cmdPlayMp3.Image = My.Resources.speakeroff_16
        End If
    End Sub

    Private Sub set_UI_recording(ByVal status_bool As Boolean)
        ' Acts only when the state changes, so repeated RECORD_ON events do not restart the
        ' recording clock. An unset Tag converts to False, so an initial False event does nothing.
        If status_bool <> CBool(cmdAudioRecord.Tag) Then
            'changement d'etat: mettre a jour TAG + affichage image
            cmdAudioRecord.Tag = status_bool

            If status_bool Then
                'en train d'enregistrer
                cmdAudioRecord.Image = My.Resources.PauseRecorderHS
                ' The recording clock is reset and restarted each time recording turns on, and
                ' only stopped when it turns off.
                clockAudioRecord.Reset()
                clockAudioRecord.StopWatchStart()
            Else
                'pas d'enregistrement
                cmdAudioRecord.Image = My.Resources.RecordHS
                clockAudioRecord.StopWatchStop()
            End If
        End If
    End Sub

    Private Sub set_UI_Volume_Mp3(ByVal volume_int As Integer)
        ' The value must lie between the trackbar's Minimum and Maximum, or the assignment throws.
        ' This raises ValueChanged but not Scroll, so the server is not updated from here.
        trkPlaybackLevel.Value = volume_int
    End Sub

#End Region

#Region " USER INTERFACE: ICONES "

    Private Sub set_UI_online_status(ByVal online_bool As Boolean)
        'online icon
        Dim img_id As System.Drawing.Bitmap

        If online_bool Then
            'online
            img_id = My.Resources.online
            picOnline.Image = img_id
            ' picOnline.Tag records the online state as a Boolean.
            picOnline.Tag = True

            'start broadcasting if ready and throughput ok
            If Me.mReceivedServerEventREADY_bool Then
                set_UI_broadcast_status(True)
            End If

            'save start-time
            ClockXmit.ChangeTime(ClockXmit.Value)
        Else
            'offline
            img_id = My.Resources.offline
            picOnline.Image = img_id
            picOnline.Tag = False
            ' Going offline clears the speed label and link alert, turns the ready icon off and
            ' stops the transmit clock.
            set_UI_bandwidth(False)
            set_UI_broadcast_status(False)
            'save schedule time
            ClockXmit.StopWatchStop()
        End If
    End Sub

    Private Sub set_UI_broadcast_status(ByVal ready_bool As Boolean)
        'UI: active icone broadcast
        Dim img_id As Bitmap

        If ready_bool Then
            img_id = My.Resources.readyon
        Else
            img_id = My.Resources.readyoff
        End If

        ' Only the image changes here; unlike the link alert, no state is kept in a Tag.
        Me.picReady.Image = img_id
    End Sub

    Private Sub set_UI_bandwidth(ByVal online_bool As Boolean)
        'colorier bandwidth si online
        Dim speed_sng As Single

        If online_bool Then
            speed_sng = mServer_obj.StatsAverageSpeed
            ' A zero or negative speed leaves the previous text in place instead of clearing it.
            If speed_sng > 0 Then
                Me.lblAverageSpeed.Text = CStr(speed_sng) + " Kb/s"
            End If
        Else
            Me.lblAverageSpeed.Text = ""
            ' Going offline always drops the link alert along with the speed display.
            Me.set_UI_LinkAlert(False)
        End If
    End Sub

    Private Sub set_UI_LinkAlert(ByVal on_bool As Boolean)
        'UI: active icone link alert
        Dim img_id As Bitmap

        If on_bool Then
            img_id = My.Resources.linkalerton
        Else
            img_id = My.Resources.linkalertoff
        End If

        'mettre a jour icone + tag
        Me.picBandwidthAlert.Image = img_id
        ' The Tag keeps the alert state so that the READY event can read it later.
        Me.picBandwidthAlert.Tag = on_bool
    End Sub

#End Region

#Region " USER INTERFACE: TRANSFERED BYTES "

    Private Sub set_UI_TotalTransfered(ByVal value_lng As Long)
        ' Str adds a leading space to positive numbers, which Trim removes: 1500 becomes "1500
        ' KB". Zero or negative values blank the label.
        If value_lng > 0 Then
            lblTotalTransfered.Text = Trim(Str(value_lng)) + " KB"
        Else
            lblTotalTransfered.Text = ""
        End If
    End Sub

    Private Function get_UI_TotalTransfered() As Long
        ' Val stops at the first non-numeric character, so the " KB" suffix is ignored and a blank
        ' label yields 0.
        Return CLng(Val(lblTotalTransfered.Text))
    End Function

#End Region

#Region " PRESETS LIST "

    Private Sub sync_preset_list()
        'find the preset that matches the broadcast settings inputs
        'called after settings are loaded or preset selected
        Dim preset_obj As New CPreset
        ' A disabled medium is matched with a speed of 0, the same as in a preset that omits it.
        Dim speed_Mp3_int As Integer
        Dim speed_Jpg_int As Integer
        Dim preset_index_int As Integer

        'replicate input conditions governing preset non validity
        If is_audio_broadcast_enabled() Then
            speed_Mp3_int = CInt(Val(txtMp3Speed.Text))
        Else
            speed_Mp3_int = 0
        End If
        If is_image_broadcast_enabled() Then
            speed_Jpg_int = CInt(Val(txtJpgSpeed.Text))
        Else
            speed_Jpg_int = 0
        End If

        'find
        preset_index_int = preset_obj.FindPreset(speed_Mp3_int, speed_Jpg_int, CInt(Val(txtJpgWidth.Text)), CInt(Val(txtJpgQuality.Text)))

        'select in combo list: item index = preset_index_int
        If preset_index_int = 0 Then
            'not found
            preset_index_int = cboPreset.Items.Count
        End If
        ' FindPreset returns a 1-based index, and 0 means no match, which selects the last combo
        ' item. For example, a result of 3 gives SelectedIndex 2, while 0 with five items gives 4.
        ' The flag is True while the assignment raises SelectedIndexChanged synchronously.
        mIgnoreCboPreset_SelectedIndexChanged_bool = True
        cboPreset.SelectedIndex = preset_index_int - 1
        mIgnoreCboPreset_SelectedIndexChanged_bool = False
    End Sub

#End Region

#Region " DATA MANAGEMENT "

    ''' <summary>
    ''' An empty path returns False and changes nothing. Otherwise the path is stored and shown in
    ''' the title before loading, even if the load then fails and defaults are applied.
    ''' </summary>
    Private Function load_custom_settings_file(ByVal path_str As String) As Boolean
        Dim load_ok_bool As Boolean = False

        If Len(path_str) > 0 Then
            'if no relative folder then use system default folder
            If InStr(path_str, "\") = 0 And InStr(path_str, Path.DirectorySeparatorChar) = 0 Then
                path_str = mCustomSettingsFolder_str + path_str
            End If

            'save path for CLOSE: save in same folder
            mCustomSettingsFile_str = path_str

            'display loaded file in caption
            Me.Text = FORM_TITLE + " " + Path.GetFileName(path_str)

            'load settings from file
            load_ok_bool = load_settings(0, path_str)

            'select preset
            Me.sync_preset_list()

        End If

        Return load_ok_bool
    End Function

    ''' <summary>
    ''' Preset 0 means a file. Only the file route falls back to defaults; a failed preset leaves
    ''' the controls unchanged.
    ''' </summary>
    Private Function load_settings(Optional ByVal preset_int As Integer = 0, _
                                   Optional ByVal path_str As String = "") As Boolean
        'load custom file (preset=0) or preset in list 
        'if file invalid then load defaults

        'control vars
        Dim load_ok_bool As Boolean

        If preset_int = 0 Then
            'load settings from custom file
            load_ok_bool = Me.load_settings_from_file(path_str)

            'load defaults if invalid
            If Not load_ok_bool Then
                Me.load_settings_from_defaults()
            End If

        Else
            'load preset
            load_ok_bool = Me.load_settings_from_preset(preset_int)
        End If

        ' The result reports the file or preset read, so it is False even when defaults were
        ' applied.
        Return load_ok_bool
    End Function

    Private Function load_settings_from_file(ByVal path_str As String) As Boolean
        'load custom settings
        'return False if file not found or invalid

        'control vars
        Dim read_ok_bool As Boolean
        Dim settings_obj As New CPreset
        Dim audio_spec_str() As String
        Dim source_found_bool As Boolean
        Dim audio_source_obj As DSoundLib.CCaptureDevice
        Dim i As Integer

        ' Controls are written only when OpenSettings succeeds; a missing or invalid file leaves
        ' every control untouched.
        With settings_obj
            'read settings file
            read_ok_bool = .OpenSettings(path_str)

            If read_ok_bool Then
                'populate UI with settings
                'session info
                ftp_url = .Url
                Me.txtFtpUser.Text = .FtpUser
                Me.txtFtpPassword.Text = .FtpPassword
                Me.txtSessionKey.Text = .SessionKey

                mManager_obj.IdxPage = .IdxPage
                mManager_obj.IdxTitle = .IdxTitle
                mManager_obj.IdxDescription = .IdxDescription
                mManager_obj.IdxImage = .IdxImage
                mManager_obj.IdxKeywords = .IdxKeywords

                mManager_obj.Enabled = .ManagementEnabled
                mManager_obj.SrvManUrl = .ManagementUrl
                mManager_obj.SrvManPasswd = .ManagementPasswd
                mManager_obj.MaxConnections = .MaxConn

                'FTP options
                Me.chkOptFtpPassive.Checked = .FtpPassiveMode
                Me.chkOptFtpRetryEnabled.Checked = .FtpRetryEnabled
                Me.txtOptFtpRetryDelay.Text = CStr(.FtpRetryDelay)

                'JPG
                Me.txtJpgFolder.Text = .JpgFolder
                Me.chkRecurseJpg.Checked = .RecurseJpg
                Me.chkDisplayJpg.Checked = .JpgDisplay

                'MP3
                Me.cboAudioSource.SelectedIndex = .AudioSource
                Me.txtAudioRecordFolder.Text = .AudioRecordFolder
                Me.txtMp3Folder.Text = .Mp3Folder
                Me.chkRecurseMp3.Checked = .RecurseMp3
                Me.txtMp3Timing.Text = Trim(Str(.Mp3Timing))

                ' The saved level must fall within the trackbar range, or the assignment throws.
                Me.trkInputLevel.Value = .LiveAudioInputLevel

                'audio input device (combolist assumed full, single sound source assumed)
                With cboLiveAudio
                    ' The device is saved as "device;input" and first defaults to item 0. For a
                    ' two-part spec such as "2;1", items are searched from last to first until
                    ' DeviceNumber 2 and InputNumber 1 match. A malformed spec or no match leaves
                    ' item 0 selected.
                    If .Items.Count > 0 Then
                        'by default set to first item of list = default sound source
                        audio_spec_str = Split(settings_obj.LiveAudioInputDevice, ";")
                        .SelectedIndex = 0

                        'set to saved device as per settings (if possible)
                        If audio_spec_str.Length = 2 Then
                            i = .Items.Count - 1
                            source_found_bool = False
                            Do While (i >= 0) And Not source_found_bool
                                ' Every item is cast to CCaptureDevice, so the list must hold only
                                ' those objects.
                                audio_source_obj = CType(.Items(i), CCaptureDevice)
                                If (audio_source_obj.DeviceNumber = CInt(Val(audio_spec_str(0)))) AndAlso _
                                   (audio_source_obj.InputNumber = CUInt(Val(audio_spec_str(1)))) Then
                                    'found: exit loop
                                    .SelectedIndex = i
                                    source_found_bool = True
                                Else
                                    i = i - 1
                                End If
                            Loop
                        End If
                    End If
                End With

                ' Playback state goes through the Tag setter so the icon and the stored state stay
                ' in step.
                Me.set_UI_playback_Mp3(.Mp3Playback)
                Me.set_UI_Volume_Mp3(.Mp3Volume)

                'JPG params
                Me.chkJpg.Checked = .Jpg
                If Not .Jpg Then
                    'no image transfer: clear image display
                    CommonServer.ShowResizedImage(Me.picGenImage, "")
                    Me.lblJpgCaption.Text = ""
                End If


                ' Only a lower bound is applied here. txtMp3Speed_LostFocus, by contrast, also
                ' caps the audio speed at the maximum.
                If .JpgSpeed < MIN_JPG_BANDWIDTH Then .JpgSpeed = MIN_JPG_BANDWIDTH
                Me.txtJpgSpeed.Text = Trim(Str(.JpgSpeed))
                Me.txtJpgTiming.Text = Trim(Str(.JpgTiming))
                Me.txtJpgQuality.Text = Trim(Str(.JpgQuality))
                Me.txtJpgWidth.Text = Trim(Str(.JpgWidth))
                Me.txtJpgHeight.Text = Trim(Str(.JpgHeight))

                'check bandwidth to prevent overrun
                If .Mp3Speed < MIN_AUDIO_BANDWIDTH Then .Mp3Speed = MIN_AUDIO_BANDWIDTH
                Me.txtMp3Speed.Text = Trim(Str(.Mp3Speed))
                Me.txtMp3SamplingRate.Text = Trim(Str(.Mp3SamplingRate))
                Me.txtMp3Bitrate.Text = Trim(Str(.Mp3Bitrate))

                'display default
                Me.lblMp3Caption.Text = ""
            End If
        End With

        Return read_ok_bool
    End Function

    ''' <summary>
    ''' A preset carries only image and audio media parameters. FTP, management, folders, device and
    ''' level controls keep their current values.
    ''' </summary>
    Private Function load_settings_from_preset(ByVal preset_int As Integer) As Boolean
        'load standard preset
        'return False if file not found (should never happen)

        'control vars
        Dim read_ok_bool As Boolean
        Dim settings_obj As New CPreset

        With settings_obj
            'read settings from current preset
            read_ok_bool = .LoadPreset(preset_int)

            If read_ok_bool Then
                'populate UI with settings

                'JPG params
                Me.chkJpg.Checked = .Jpg
                If Not .Jpg Then
                    'no image transfer: clear image display
                    CommonServer.ShowResizedImage(Me.picGenImage, "")
                    Me.lblJpgCaption.Text = ""
                End If

                If .JpgSpeed < MIN_JPG_BANDWIDTH Then .JpgSpeed = MIN_JPG_BANDWIDTH
                Me.txtJpgSpeed.Text = Trim(Str(.JpgSpeed))
                Me.txtJpgTiming.Text = Trim(Str(.JpgTiming))
                Me.txtJpgQuality.Text = Trim(Str(.JpgQuality))
                Me.txtJpgWidth.Text = Trim(Str(.JpgWidth))
                Me.txtJpgHeight.Text = Trim(Str(.JpgHeight))


                'MP3 params
                If .Audio Then
                    ' A preset with audio takes it from files; otherwise audio is muted.
                    Me.cboAudioSource.SelectedIndex = AudioSources.FILES
                Else
                    Me.cboAudioSource.SelectedIndex = AudioSources.MUTE
                End If
                'check bandwidth to prevent overrun
                If .Mp3Speed < MIN_AUDIO_BANDWIDTH Then .Mp3Speed = MIN_AUDIO_BANDWIDTH
                Me.txtMp3Speed.Text = Trim(Str(.Mp3Speed))
                Me.txtMp3SamplingRate.Text = Trim(Str(.Mp3SamplingRate))
                Me.txtMp3Bitrate.Text = Trim(Str(.Mp3Bitrate))

                'display default
                Me.lblMp3Caption.Text = ""
            End If
        End With

        Return read_ok_bool
    End Function

    ''' <summary>
    ''' Only these controls and management fields are reset; every other control keeps its current
    ''' value. InstallCode in My.Settings is cleared as part of the defaults.
    ''' </summary>
    Private Sub load_settings_from_defaults()
        'apply defaults to UI settings

        My.Settings.InstallCode = ""

        'FTP options
        Me.chkOptFtpPassive.Checked = True
        Me.chkOptFtpRetryEnabled.Checked = True
        Me.txtOptFtpRetryDelay.Text = "60"

        'MP3
        Me.txtMp3Timing.Text = "1" 'prevent timer > encoding

        'management settings: initialise parameters + UI + server class until last online update downloaded
        mManager_obj.Enabled = False
        mManager_obj.SrvManUrl = ""
        ' Management stays disabled with no URL and the default connection limit.
        mManager_obj.MaxConnections = MANAGER_MAXCONN

        'suitable default: audio broadcast disabled > play button off
        Me.set_UI_playback_Mp3(False)
    End Sub

    ''' <summary>
    ''' The path is passed unchanged to SaveSettings, and its result is returned.
    ''' </summary>
    Private Function save_settings(Optional ByVal path_str As String = "") As Boolean
        'save settings triggered by button save (path=)
        'or on close (path=full pathname) 
        'return False if write in file failed (path provided by menu FS)

        'control vars
        Dim settings_obj As New CPreset
        Dim write_ok_bool As Boolean
        Dim using_preset_bool As Boolean

        'determine setting destination: no path = preset
        using_preset_bool = (Len(path_str) = 0)

        'transfer UI inputs to settings holder
        With settings_obj
            ' Fields are copied in the same groups that load_settings_from_file restores, so a
            ' saved file loads back into the same controls.
            .Url = Me.ftp_url
            .FtpUser = Me.txtFtpUser.Text.Trim
            .FtpPassword = Me.txtFtpPassword.Text.Trim

            'FTP options
            .FtpPassiveMode = Me.chkOptFtpPassive.Checked
            .FtpRetryEnabled = Me.chkOptFtpRetryEnabled.Checked
            .FtpRetryDelay = CInt(Val(Me.txtOptFtpRetryDelay.Text))

            .SessionKey = Me.txtSessionKey.Text.Trim

            'MODE JPG
            .Jpg = Me.chkJpg.Checked
            .RecurseJpg = Me.chkRecurseJpg.Checked
            .JpgSpeed = CInt(Val(Me.txtJpgSpeed.Text))
            .JpgFolder = Me.txtJpgFolder.Text.Trim
            .JpgTiming = CSng(Val(Me.txtJpgTiming.Text))
            .JpgQuality = CInt(Val(Me.txtJpgQuality.Text))
            .JpgWidth = CInt(Val(Me.txtJpgWidth.Text))
            .JpgHeight = CInt(Val(Me.txtJpgHeight.Text))
            .JpgDisplay = chkDisplayJpg.Checked

            'MODE MP3
            .AudioSource = mAudioSource_int
            .AudioRecordFolder = Me.txtAudioRecordFolder.Text.Trim
            .RecurseMp3 = Me.chkRecurseMp3.Checked
            .Mp3Speed = CInt(Val(Me.txtMp3Speed.Text))
            .Mp3Folder = Me.txtMp3Folder.Text.Trim
            .Mp3Timing = CSng(Val(Me.txtMp3Timing.Text))
            .Mp3SamplingRate = CInt(Val(Me.txtMp3SamplingRate.Text))
            .Mp3Bitrate = CInt(Val(Me.txtMp3Bitrate.Text))
            ' Playback is read through is_audio_playback_enabled rather than the button Tag
            ' directly.
            .Mp3Playback = is_audio_playback_enabled()
            .Mp3Volume = Me.trkPlaybackLevel.Value

            'audio input device
            If cboLiveAudio.Items.Count > 0 Then
                'combolist not empty: save info on selected device
                With CType(cboLiveAudio.SelectedItem, CCaptureDevice)
                    ' Stored as "device;input", the two-part format that load_settings_from_file
                    ' searches for.
                    settings_obj.LiveAudioInputDevice = CStr(.DeviceNumber) + ";" + CStr(.InputNumber)
                End With
            Else
                'combolist empty (no live device): save placeholder value
                settings_obj.LiveAudioInputDevice = "0;0"
            End If
            ' The live input level is saved even when the source is not LIVE.
            .LiveAudioInputLevel = Me.trkInputLevel.Value

            'management
            .IdxPage = mManager_obj.IdxPage
            .IdxTitle = mManager_obj.IdxTitle
            .IdxDescription = mManager_obj.IdxDescription
            .IdxImage = mManager_obj.IdxImage
            .IdxKeywords = mManager_obj.IdxKeywords
            .ManagementEnabled = mManager_obj.Enabled
            .ManagementUrl = mManager_obj.SrvManUrl
            .ManagementPasswd = mManager_obj.SrvManPasswd
            ' Management values are taken from mManager_obj, not from controls on this form.
            .MaxConn = mManager_obj.MaxConnections

            'save settings
            write_ok_bool = .SaveSettings(path_str)
        End With

        Return write_ok_bool
    End Function

#End Region
End Class
