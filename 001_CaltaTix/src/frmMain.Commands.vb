' Event handlers for the main window of a streaming server. Load builds the shared objects in
' order: mManager_obj, then mServer_obj bound to it, then Audio_obj. It then restores settings and
' the per-install code, and applies any command-line options. The other handlers read and change
' that shared state: they edit the settings file in mCustomSettingsFile_str, start or stop the
' server, switch presets and audio sources, and drive reload and recording on mServer_obj, but
' only while a transfer is running. Closing saves settings and, during a transfer, cancels the
' first close and asks the server to stop.
Imports DSoundLib
Imports CaltaTix.CommonServer
Imports System.ComponentModel

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private WithEvents mServer_obj As CServer

    Private Sub FrmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim sCmdArg As String
        Dim cmdln_args_obj As CArgs

        ' Randomize seeds the VB Rnd generator, and KeyPreview lets the form see key presses
        ' before the focused control does.
        Randomize()
        Cursor = Cursors.AppStarting
        KeyPreview = True

        ' The UI refresh timer ticks at the codec's level-sampling interval, so each tick matches
        ' one level sample; it starts disabled while the clock timer runs at once.
        timRefreshUI.Interval = CodecVorbis.LEVEL_SAMPLING_INTERVAL
        timRefreshUI.Enabled = False
        timClocks.Enabled = True

        ' The manager is created disabled and capped at MANAGER_MAXCONN. It must exist before the
        ' server, because the server is given it right after construction.
        mManager_obj = New CManage()
        With mManager_obj
            .Enabled = False
            .MaxConnections = MANAGER_MAXCONN
        End With
        mServer_obj = New CServer()
        mServer_obj.ServerManager = mManager_obj

        'populate input devices list
        Audio_obj = New CAudio(Me)
        ' Input devices are listed only when CAudio reports NO_ERROR; otherwise its error text
        ' goes to the status line instead.
        If Audio_obj.ErrorCode = CAudio.ErrorCodes.NO_ERROR Then
            Dim input_devices_al As ArrayList = Audio_obj.GetInputDevices

            If input_devices_al IsNot Nothing Then
                For Each input_dev_obj As CCaptureDevice In input_devices_al
                    cboLiveAudio.Items.Add(input_dev_obj)
                Next
                cboLiveAudio.SelectedIndex = 0
            Else
                print_status("audio input devices not found")
            End If

        Else
            print_status(Audio_obj.ErrorStr)
        End If

        cmdAudioRecord.Tag = False
        ' The session key box is capped at the length CStreamPage accepts for a key.
        txtSessionKey.MaxLength = CStreamPage.MAX_KEY_LENGTH

        'load settings
        mCustomSettingsFolder_str = System.AppDomain.CurrentDomain.BaseDirectory

        'load default server settings
        If Not load_settings(CPreset.PresetLabelsEnum.CUSTOM, "") Then
            ' When the custom settings fail to load, the network-cable preset is used instead and
            ' saved at once, through the same call that Closing uses.
            load_settings(CPreset.PresetLabelsEnum.NETWORK_CABLE, "")
            save_settings("")
        End If

        'ensure install code is set
        Dim iInstallCode_str As String
        Dim install_code_guid As Guid
        ' The install code is kept in the VB per-user registry settings in encoded form. A stored
        ' value is decoded. On first run a new lowercase GUID string is made, encoded and saved,
        ' so later runs read back the same code.
        Dim install_code_str As String = GetSetting(REG_KEY_APPNAME, REG_KEY_SECTION, REG_KEY_INSTALLCODE, "")
        If Len(install_code_str) > 0 Then
            iInstallCode_str = CQcode.Decode(install_code_str, CQcode.CipherCodes.NETWORK_2_WAY)
        Else
            install_code_guid = System.Guid.NewGuid()
            iInstallCode_str = LCase(install_code_guid.ToString)
            SaveSetting(REG_KEY_APPNAME, REG_KEY_SECTION, REG_KEY_INSTALLCODE, CQcode.Encode(iInstallCode_str, CQcode.CipherCodes.NETWORK_2_WAY))
        End If
        ' The code must be in My.Settings before the home link is built below, because the link
        ' data includes it.
        My.Settings.InstallCode = iInstallCode_str
        set_UI_Idle()
        set_UI_online_status(False)

        cboPreset.Items.AddRange(CPreset.PresetLabels)
        sync_preset_list()

        enable_security_feature(False)

        Dim app_info_obj As CAssemblyInfo = New CAssemblyInfo
        With lnkHome
            ' The link target is the label's own text plus a query of title, version and install
            ' code. The click handler passes it to Process.Start.
            .Links(0).LinkData = .Text & "/index.htm?t=" & app_info_obj.Title & "&v=" & app_info_obj.Version & "&i=" & My.Settings.InstallCode
        End With

        ClockLocal.ChangeTime(Now())
        ClockXmit.Reset()
        ClockTimer.Reset()

        sCmdArg = Trim(Command())
        ' The command line is parsed only when it is not blank. "use" loads a settings file and
        ' shows a warning if that fails. "start" repaints the window before starting the
        ' connection.
        If Len(sCmdArg) > 0 Then
            cmdln_args_obj = New CArgs(sCmdArg)
            If cmdln_args_obj.ContainsKey("use") Then
                If Not load_custom_settings_file(cmdln_args_obj("use")) Then
                    MsgBox("The settings file specified by the 'use' option of the cmd line failed to load:" & vbNewLine & "'" & cmdln_args_obj("use") & "'", MsgBoxStyle.Exclamation, "BS-Server Warning")
                End If
            End If
            If cmdln_args_obj.ContainsKey("start") Then
                Refresh()
                'auto start the connection with the current settings 
                start_connection()
            End If
        End If

    End Sub

    Private Sub frmMain_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The Static flag keeps its value across calls. A second Closing event returns at once
        ' without setting e.Cancel, so a close requested after the first cancelled one goes
        ' through.
        Static closing_started_bool As Boolean
        'run the closing sequence only once
        If closing_started_bool = True Then Exit Sub
        closing_started_bool = True

        save_settings("") 'ensures new preset settings are saved (if any) 
        If transfer_in_progress Then
            print_status("quitting")
            mServer_obj.ExitRequest = True
            mServer_obj.StopServer()
            ' While a transfer runs the close is cancelled, with ExitRequest set before
            ' StopServer; Audio_obj stays for the codecs that are still stopping.
            e.Cancel = True
        Else
            Audio_obj = Nothing
        End If
    End Sub

    Private Sub chkOptFtpRetryEnabled_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOptFtpRetryEnabled.CheckedChanged
        ' The guard covers this event firing before Load has created the server object.
        If Not mServer_obj Is Nothing Then
            mServer_obj.FtpRetryEnabled_bool = chkOptFtpRetryEnabled.Checked
        End If
    End Sub

    Private Sub lnkHome_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHome.LinkClicked
        e.Link.Visited = True
        Process.Start(CStr(e.Link.LinkData))
    End Sub

    Private Sub mnuFileOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileOpen.Click, cmdOpenSettings.Click

        Dim dlg As OpenFileDialog = New OpenFileDialog()
        ' The dialog opens in the folder of the current settings file, or, when no file is known
        ' yet, in the application's base directory.
        Dim iFolder_str As String = mCustomSettingsFolder_str
        Dim iFile_str As String = mCustomSettingsFile_str
        If Len(iFile_str) <> 0 Then iFolder_str = IO.Path.GetDirectoryName(iFile_str)
        With dlg
            .InitialDirectory = iFolder_str
            .Filter = "settings files (*.set)|*.set"
            .FilterIndex = 1
            .RestoreDirectory = True
            If Len(iFile_str) > 0 Then .FileName = iFile_str
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                iFile_str = .FileName
            Else
                iFile_str = ""
            End If
        End With
        dlg.Dispose()
        ' On cancel the name is empty, so nothing is loaded and the edits in the window stay.
        load_custom_settings_file(iFile_str)

    End Sub
    Private Sub mnuFileSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSave.Click, cmdSaveSettings.Click
        'save settings for current preset; if current preset is custom
        ' and not saved yet, request a file name and save settings

        If Len(mCustomSettingsFile_str) = 0 Then
            show_save_file_dialog()
        End If
        'save settings
        save_settings(mCustomSettingsFile_str)

    End Sub
    Private Sub mnuFileSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileSaveAs.Click
        'save custom settings file

        If show_save_file_dialog() Then
            'save settings
            save_settings(mCustomSettingsFile_str)
        End If

    End Sub

    ''' <summary>
    ''' The result defaults to False and becomes True only on OK. On cancel iFile_str keeps the
    ''' previous name, so the stored name is unchanged and only the title is rewritten.
    ''' </summary>
    Private Function show_save_file_dialog() As Boolean
        'prompts file to save custom settings; returns False on cancel

        Dim dlg As SaveFileDialog = New SaveFileDialog()
        Dim iFolder_str As String = mCustomSettingsFolder_str
        Dim iFile_str As String = mCustomSettingsFile_str
        If Len(iFile_str) <> 0 Then iFolder_str = IO.Path.GetDirectoryName(iFile_str)

        With dlg
            .InitialDirectory = iFolder_str
            .Filter = "settings files (*.set)|*.set"
            .FilterIndex = 1
            .RestoreDirectory = True
            .AddExtension = True
            .DefaultExt = "set"
            If Len(iFile_str) > 0 Then .FileName = iFile_str
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                iFile_str = .FileName
                show_save_file_dialog = True
            End If
        End With
        dlg.Dispose()

        ' save new file location
        mCustomSettingsFile_str = iFile_str
        Me.Text = FORM_TITLE & " " & System.IO.Path.GetFileName(mCustomSettingsFile_str)

    End Function

    Private Sub mnuFileExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFileExit.Click
        Me.Close()
    End Sub

    Private Sub mnuCommandStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCommandStart.Click, cmdStartStream.Click
        start_connection()
    End Sub
    Private Sub mnuCommandStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCommandStop.Click, cmdStopStream.Click
        ' The UI is put in its stopping state before StopServer is called, so the window reflects
        ' the request while the server shuts down.
        set_UI_Stopping()
        print_status("disconnecting")
        mServer_obj.StopServer()
    End Sub
    Private Sub mnuCommandSrvManagement_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCommandSrvManagement.Click
        Dim iFrm As frmManage = New frmManage
        With iFrm
            .ServerManager = mManager_obj
            .ShowDialog()
        End With
    End Sub

    Private Sub cboPreset_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboPreset.SelectedIndexChanged

        If Not transfer_in_progress And Not mIgnoreCboPreset_SelectedIndexChanged_bool Then
            ' Combo entries map to preset values shifted by one. With 4 items, index 0 loads
            ' preset 1 and index 2 loads preset 3. The last index gives 4, which fails the test,
            ' so that entry loads nothing. The ignore flag lets code change the selection without
            ' reloading.
            Dim preset_idx As Integer = cboPreset.SelectedIndex + 1
            If preset_idx < cboPreset.Items.Count Then
                load_settings(preset_idx, "")
                set_UI_Idle()
            End If
        End If

    End Sub

    Private Sub mnuCommandStart_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCommandStart.EnabledChanged
        ' These two handlers copy the menu items' enabled state to the matching buttons, so only
        ' the menu items need to be set elsewhere.
        cmdStartStream.Enabled = mnuCommandStart.Enabled
    End Sub

    Private Sub mnuCommandStop_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCommandStop.EnabledChanged
        cmdStopStream.Enabled = mnuCommandStop.Enabled
    End Sub

    Private Sub cboAudioSource_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboAudioSource.SelectedIndexChanged

        Dim old_source As AudioSources = mAudioSource_int
        mAudioSource_int = cboAudioSource.SelectedIndex

        ' Mute is refused while connected. Resetting the index raises this event again: old_source
        ' then reads as MUTE and the restored source takes the normal path below, which resends it
        ' to the server.
        If is_connected() And mAudioSource_int = AudioSources.MUTE Then
            cboAudioSource.SelectedIndex = old_source
            Exit Sub
        End If
        set_UI_Input_Mp3(mAudioSource_int)

        If is_connected() Then
            ' Switching to live input turns playback off on the server before the new source is
            ' applied.
            If mAudioSource_int = AudioSources.LIVE Then
                mServer_obj.AudioPlayback_bool = False
            End If
            mServer_obj.AudioSource = mAudioSource_int
        End If

    End Sub

    Private Sub cmdReloadMp3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdReloadMp3.Click

        Dim errstr As String = Nothing

        ' A reload happens only during a transfer with audio broadcast on. The typed folder and
        ' recurse flag are pushed first, so the reload uses them, and on failure errstr carries
        ' the message.
        If transfer_in_progress Then
            If is_audio_broadcast_enabled() Then
                With mServer_obj
                    .AudioFolder = Trim(txtMp3Folder.Text)
                    .RecurseAudioFolder_bool = chkRecurseMp3.Checked
                    If .ReloadAudioFolder(errstr) Then
                        print_status("Audio folder reloaded: " & .AudioFilesCount & " files in " & .AudioFolder)
                    Else
                        print_status(errstr)
                    End If
                End With
            End If
        End If

    End Sub

    Private Sub cmdMp3Folder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMp3Folder.Click
        Dim path_str As String
        Dim dlg As FolderBrowserDialog = New FolderBrowserDialog()
        path_str = txtMp3Folder.Text.Trim

        With dlg
            ' The browser is rooted at the desktop and preselects the typed path. The text box
            ' changes only on OK.
            .RootFolder = System.Environment.SpecialFolder.Desktop
            .Description = "Send audio from folder:"
            .ShowNewFolderButton = False

            If Len(path_str) > 0 Then
                .SelectedPath = path_str
            End If

            If .ShowDialog() = DialogResult.OK Then
                txtMp3Folder.Text = .SelectedPath
            End If
        End With

    End Sub

    Private Sub cmdAudioRecordFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAudioRecordFolder.Click
        Dim path_str As String
        Dim dlg As FolderBrowserDialog = New FolderBrowserDialog()
        path_str = txtAudioRecordFolder.Text.Trim

        With dlg
            .RootFolder = System.Environment.SpecialFolder.Desktop
            .Description = "Save audio records to folder:"
            .ShowNewFolderButton = False

            If Len(path_str) > 0 Then
                .SelectedPath = path_str
            End If

            If .ShowDialog() = DialogResult.OK Then
                txtAudioRecordFolder.Text = .SelectedPath
            End If
        End With

    End Sub
    Private Sub cmdAudioRecord_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAudioRecord.Click

        If transfer_in_progress Then
            If is_audio_broadcast_enabled() Then
                With mServer_obj
                    ' The button toggles recording: when a recording is running it stops and the
                    ' UI is switched off first.
                    If is_recording() Then
                        .Record = False
                        set_UI_recording(False)
                    Else
                        ' The folder is set before Record is switched on, so recording starts with
                        ' the folder currently typed in; a recording that fails turns the button off.
                        .RecordFolder = Trim(txtAudioRecordFolder.Text)
                        set_UI_recording(True)
                        .Record = True
                    End If
                End With
            End If
        End If

    End Sub
    Private Sub cboLiveAudio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboLiveAudio.SelectedIndexChanged
        Dim input_dev_obj As CCaptureDevice = cboLiveAudio.SelectedItem
        Dim succeed_bool As Boolean

        Try
            ' Exceptions from SetInputDevice are swallowed, leaving succeed_bool False, so a throw
            ' is reported the same way as a False result.
            succeed_bool = Audio_obj.SetInputDevice(input_dev_obj.DeviceNumber, input_dev_obj.InputNumber)
        Catch ex As Exception
        End Try
        If Not succeed_bool Then
            print_status("SetInputDevice(" & input_dev_obj.Description & ") failed")
        End If
    End Sub

End Class
