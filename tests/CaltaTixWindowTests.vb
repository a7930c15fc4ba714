Imports System.IO
Imports System.Windows.Forms
Imports CaltaTix
Imports Xunit

<Collection("CaltaTix")>
Public Class CaltaTixWindowTests

    <Fact>
    Public Sub Start_lists_mixer_lines_and_writes_defaults_and_install_code()
        UseAsEntryAssembly()
        Dim settings_path_str As String = New CSettings(True).Path
        File.Delete(settings_path_str)
        Dim form As frmMain = OpenCaltaTix()
        Try
            Assert.Equal(3, form.cboLiveAudio.Items.Count)
            Assert.True(File.Exists(settings_path_str))
            Assert.Equal(CPreset.DEFAULT_PRESET - 1, form.cboPreset.SelectedIndex)

            Dim code_str As String = CaltaTix.My.MySettings.Default.InstallCode
            Assert.Matches("^[0-9a-f-]{36}$", code_str)
            Assert.Equal(code_str, CQcode.Decode(GetSetting("BS-Server", "state", "A10"), CQcode.CipherCodes.NETWORK_2_WAY))

            Dim about As New frmAbout With {.CodeEdition = "RF", .FormTitle = "BS-Server Free Edition"}
            about.Show()
            Assert.Equal(code_str, about.txtAboutInstallationCode.Text)
            Assert.StartsWith(New CAssemblyInfo().Version & " RF", about.lblVersion.Text)
            Clipboard.Clear()
            about.cmdAboutCopy.PerformClick()
            Assert.Equal(code_str, Clipboard.GetText())
            about.Close()
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Settings_files_save_open_and_save_on_exit()
        Dim folder_str As String = NewFolder()
        Dim set_str As String = Path.Combine(folder_str, "show.set")
        Dim form As frmMain = OpenCaltaTix()
        form.TxtFtpHost.Text = "127.0.0.1:2121"
        form.txtFtpDir.Text = "live"
        form.txtFtpUser.Text = "alice"
        form.txtMp3Folder.Text = folder_str
        form.chkRecurseMp3.Checked = True
        Assert.True(CallPrivate(form, "save_settings", set_str))

        form.txtFtpUser.Text = "bob"
        form.txtMp3Folder.Text = ""
        Assert.True(CallPrivate(form, "load_custom_settings_file", set_str))
        Assert.Equal("alice", form.txtFtpUser.Text)
        Assert.Equal("127.0.0.1:2121", form.TxtFtpHost.Text)
        Assert.Equal("/live", form.txtFtpDir.Text)
        Assert.Equal(folder_str, form.txtMp3Folder.Text)
        Assert.True(form.chkRecurseMp3.Checked)
        Assert.EndsWith("show.set", form.Text)

        ' a cancelled Open keeps the edits
        form.txtFtpUser.Text = "bob"
        CancelNextDialog()
        form.mnuFileOpen.PerformClick()
        Assert.Equal("bob", form.txtFtpUser.Text)

        Assert.False(CallPrivate(form, "load_custom_settings_file", Path.Combine(folder_str, "missing.set")))

        ' the settings in the window are saved on exit and come back at the next start
        form.txtFtpUser.Text = "carol"
        form.Close()
        form = OpenCaltaTix()
        Assert.Equal("carol", form.txtFtpUser.Text)
        form.Close()
    End Sub

    ''' <summary>Cancels the next modal dialog once the window's loop shows it.</summary>
    Private Shared Sub CancelNextDialog()
        Dim timer As New Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   For Each open_form As Form In Application.OpenForms.Cast(Of Form).ToArray
                                       If open_form.Modal Then
                                           timer.Stop()
                                           open_form.DialogResult = DialogResult.Cancel
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    <Fact>
    Public Sub Presets_fill_the_fields_and_the_combo_follows_the_values()
        Dim form As frmMain = OpenCaltaTix()
        Try
            form.cboPreset.SelectedIndex = 0          ' Audio + images, SHQ (368 Kbps)
            Assert.True(form.chkJpg.Checked)
            Dim jpg_speed_str As String = form.txtJpgSpeed.Text
            Dim mp3_speed_str As String = form.txtMp3Speed.Text
            Assert.Equal(368, CInt(jpg_speed_str) + CInt(mp3_speed_str))

            form.cboPreset.SelectedIndex = 11         ' Images only, LQ (30 Kbps)
            Assert.Equal(0, form.cboAudioSource.SelectedIndex)
            Assert.Equal("30", form.txtJpgSpeed.Text)

            ' values typed to match a preset select it; others select "Custom settings"
            form.cboPreset.SelectedIndex = 0
            form.txtJpgQuality.Text = "1"
            CallPrivate(form, "sync_preset_list")
            Assert.Equal(form.cboPreset.Items.Count - 1, form.cboPreset.SelectedIndex)
            form.cboPreset.SelectedIndex = 0
            CallPrivate(form, "sync_preset_list")
            Assert.Equal(0, form.cboPreset.SelectedIndex)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Command_line_names_a_settings_file_and_start()
        Dim args As New CArgs("/use:""my show.set"" /start")
        Assert.Equal("my show.set", args("use"))
        Assert.True(args.ContainsKey("start"))
        Assert.False(New CArgs("-noshadow").ContainsKey("use"))
        ' a switch given twice, in either letter case: the last one counts
        Dim twice As New CArgs("/use:a.set /start /USE:b.set")
        Assert.Equal("b.set", twice("use"))
        Assert.True(twice.ContainsKey("start"))
    End Sub

    <Fact>
    Public Sub Server_management_dialog_keeps_the_home_page_fields()
        Dim folder_str As String = NewFolder()
        Dim form As frmMain = OpenCaltaTix()
        Try
            Dim manager As CManage = GetPrivate(form, "mManager_obj")
            Dim dialog As New frmManage With {.ServerManager = manager}
            dialog.Show()
            Assert.False(dialog.chkSrvManEnabled.Enabled)     ' not in this edition
            dialog.txtIdxTitle.Text = " My radio "
            dialog.txtIdxPage.Text = "radio.htm"
            dialog.txtIdxKeywords.Text = "music"
            dialog.cmdOk.PerformClick()
            Assert.Equal("My radio", manager.IdxTitle)
            Assert.Equal("radio.htm", manager.IdxPage)

            Assert.True(CallPrivate(form, "save_settings", Path.Combine(folder_str, "a.set")))
            manager.IdxTitle = ""
            CallPrivate(form, "load_custom_settings_file", Path.Combine(folder_str, "a.set"))
            Assert.Equal("My radio", manager.IdxTitle)
            Assert.Equal("music", manager.IdxKeywords)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Clocks_stopwatch_starts_stops_and_resets()
        Dim form As frmMain = OpenCaltaTix()
        Try
            form.cmdTimerStartStop.PerformClick()
            Assert.True(form.ClockTimer.Counting)
            Threading.Thread.Sleep(1100)
            form.ClockTimer.ShowTime()
            form.cmdTimerStartStop.PerformClick()
            Assert.False(form.ClockTimer.Counting)
            Dim stopped_dat As Date = form.ClockTimer.Value
            Assert.True(stopped_dat.TimeOfDay.TotalSeconds >= 1)
            Threading.Thread.Sleep(1100)
            form.ClockTimer.ShowTime()
            Assert.Equal(stopped_dat, form.ClockTimer.Value)
            form.cmdTimerReset.PerformClick()
            Assert.Equal(0, form.ClockTimer.Value.TimeOfDay.TotalSeconds)

            form.cmdXmitReset.PerformClick()                 ' not connected: stays at zero
            Assert.False(form.ClockXmit.Counting)
            Assert.True(form.ClockLocal.Counting)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Numeric_fields_take_digits_and_keep_their_limits()
        Dim box As New NumericTextBox With {.MaxValueEnabled = True, .MaxValue = 192, .MinValueEnabled = True, .MinValue = 18}
        For Each key_chr As Char In "1x9" & ControlChars.Back & "2a0"
            Dim e As New KeyPressEventArgs(key_chr)
            CallPrivate(box, "OnKeyPress", e)
            Assert.Equal(Not Char.IsDigit(key_chr) AndAlso key_chr <> ControlChars.Back, e.Handled)
        Next
        box.Text = "500"
        CallPrivate(box, "OnLeave", EventArgs.Empty)
        Assert.Equal("192", box.Text)
        box.Text = "7"
        CallPrivate(box, "OnLeave", EventArgs.Empty)
        Assert.Equal("18", box.Text)

        Dim decimal_box As New NumericTextBox With {.Decimals = 1}
        Dim dot As New KeyPressEventArgs("."c)
        CallPrivate(decimal_box, "OnKeyPress", dot)
        Assert.False(dot.Handled)
        decimal_box.Text = "2.57"
        CallPrivate(decimal_box, "OnLeave", EventArgs.Empty)
        Assert.Equal("2.5", decimal_box.Text)
    End Sub

End Class
