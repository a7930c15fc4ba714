Imports System.IO
Imports System.Windows.Forms
Imports CaltaTix
Imports Xunit

''' <summary>Broadcasts to a real FTP server (Debian's pyftpdlib) on 127.0.0.1.</summary>
<Collection("CaltaTix")>
Public Class CaltaTixBroadcastTests
    Implements IDisposable

    Private ReadOnly mSite_str As String = NewFolder()
    Private mFtp_obj As Process
    Private mForm_obj As frmMain

    Public Sub New()
        StartFtp()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mForm_obj IsNot Nothing AndAlso Not mForm_obj.IsDisposed Then
            If mForm_obj.mnuCommandStop.Enabled Then
                mForm_obj.mnuCommandStop.PerformClick()
                WaitFor(Function() mForm_obj.mnuCommandStart.Enabled, 30000)
            End If
            mForm_obj.Close()
        End If
        StopFtp()
    End Sub

    Private Sub StartFtp()
        mFtp_obj = StartProcess("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p 2121 -w -u user -P pass -d " & mSite_str)
        Assert.True(WaitFor(Function() Listening(2121), 10000))
    End Sub

    Private Sub StopFtp()
        If Not mFtp_obj.HasExited Then mFtp_obj.Kill()
        mFtp_obj.WaitForExit()
    End Sub

    Private ReadOnly Property Live(ByVal name_str As String) As String
        Get
            Return Path.Combine(mSite_str, "live", name_str)
        End Get
    End Property

    ''' <summary>The window set for the site, audio only at 48 Kbps from the given source.</summary>
    Private Function Window(ByVal audio_source_int As Integer) As frmMain
        UseAsEntryAssembly()
        File.Delete(New CSettings(True).Path)                  ' start from the defaults
        mForm_obj = OpenCaltaTix()
        With mForm_obj
            .cboPreset.SelectedIndex = 6
            .TxtFtpHost.Text = "127.0.0.1:2121"
            .txtFtpDir.Text = "live"
            .txtFtpUser.Text = "user"
            .txtFtpPassword.Text = "pass"
            .txtOptFtpRetryDelay.Text = "2"
            .chkOptFtpRetryEnabled.Checked = True
            .cboAudioSource.SelectedIndex = audio_source_int   ' 0 Mute, 1 Live, 2 Files, 3 Tune
            .txtSessionKey.Text = ""
        End With
        Return mForm_obj
    End Function

    Private Function Status() As String
        Return String.Join(vbLf, mForm_obj.lstStatus.Items.Cast(Of Object).Select(Function(o) o.ToString))
    End Function

    Private Function ReadIndex() As CStreamIndex
        Dim index As New CStreamIndex
        ' the FTP server writes the file as its upload comes in, so a read may find it half-written
        WaitFor(Function()
                    index.Xml = File.ReadAllText(Live("index.xml"))
                    Return index.ErrorCode = 0
                End Function, 10000)
        Return index
    End Function

    Private Function Started(ByVal form As frmMain) As Boolean
        form.cmdStartStream.PerformClick()
        Return WaitFor(Function() File.Exists(Live("index.xml")), 240000)
    End Function

    <Fact>
    Public Sub Start_uploads_site_ring_and_index_then_stop_ends_them()
        Dim form As frmMain = Window(3)
        Assert.True(Started(form), Status())
        For Each name_str As String In {"index.htm", "index.png", "index_usr.png", "GarveNex_Setup.msi", "init.dat"}
            Assert.True(File.Exists(Live(name_str)), name_str)
        Next
        Assert.Contains("On air since", File.ReadAllText(Live("index.htm")))
        Dim index As CStreamIndex = ReadIndex()
        Assert.Equal(0, index.ErrorCode)
        Assert.Equal(0, (index.ServerFilesCount - 1) Mod 3)
        Assert.True(index.ServerFilesCount >= 16)
        Assert.Equal(index.ServerFilesCount, Directory.GetFiles(Path.Combine(mSite_str, "live"), "*.DAT").Length)
        Assert.Equal(48.0!, index.Speed)
        Assert.False(index.Encryption)
        Assert.True(WaitFor(Function() CBool(GetPrivate(form, "mReceivedServerEventREADY_bool")), 10000))
        Assert.True(WaitFor(Function() form.lblAverageSpeed.Text.EndsWith("Kb/s"), 120000))
        Assert.Equal("TUNE", form.lblMp3Caption.Text)
        Assert.True(form.ClockXmit.Counting)
        Assert.False(form.mnuCommandStart.Enabled)

        form.mnuCommandStop.PerformClick()
        Assert.True(WaitFor(Function() form.mnuCommandStart.Enabled, 30000))
        Assert.Equal("END", ReadIndex().FirstPage)
        Assert.Contains("Off air since", File.ReadAllText(Live("index.htm")))
        Assert.False(form.ClockXmit.Counting)

        ' the data pages carry about as many seconds of audio as their upload at the speed takes
        Dim audio As CStreamIndex.StreamInfo = index.Streams("audio/vorbis")
        Dim decoder As New CVorbisDecoder
        Assert.True(decoder.StartDecoder(2, audio.sampling_rate_int, audio.bitrate_int))
        Dim packet As New List(Of Byte), pcm_byt() As Byte = Nothing, pcm_dbl As Double, upload_dbl As Double
        Dim pages = Directory.GetFiles(Path.Combine(mSite_str, "live"), "*.DAT").Select(Function(f) New CStreamPage With {.Buffer = File.ReadAllBytes(f)})
        For Each page As CStreamPage In pages.Where(Function(p) p.PageType = CStreamPage.PageTypes.DATAPAGE).OrderBy(Function(p) p.Pagenum)
            Assert.InRange(page.UnpackedDataLength, index.DataSize * 0.95, index.DataSize)   ' a page is queued once full
            Dim data_byt(page.DataLength - 1) As Byte
            page.GetData(data_byt)
            ' one stream: its count of segments, its segment list, then the data
            Dim list_int As Integer = sizeof_streams_count + sizeof_segments_count
            Dim offset_int As Integer = list_int + sizeof_seg_descriptor * BitConverter.ToInt32(data_byt, sizeof_streams_count)
            For entry_int As Integer = list_int To offset_int - sizeof_seg_descriptor Step sizeof_seg_descriptor
                Dim type As Seg_types = CType(data_byt(entry_int), Seg_types)
                If type = Seg_types.NULLSEG Then Continue For                          ' a NULL segment has no bytes
                Dim length_int As Integer = BitConverter.ToInt32(data_byt, entry_int + sizeof_seg_type)
                packet.AddRange(data_byt.Skip(offset_int).Take(length_int))
                offset_int += length_int
                If type = Seg_types.SINGLEDATASEG OrElse type = Seg_types.LASTDATASEG Then
                    decoder.Input(packet.ToArray, packet.Count)
                    pcm_dbl += decoder.Output(pcm_byt) / (audio.sampling_rate_int * AUDIO_CHANNELS * BYTES_PER_SAMPLE)
                    packet.Clear()
                End If
            Next
            upload_dbl += page.UnpackedDataLength * 8 / (index.Speed * 1024)
        Next
        decoder.StopDecoder()
        Assert.InRange(pcm_dbl, upload_dbl * 0.9, upload_dbl * 1.1)
    End Sub

    <Fact>
    Public Sub Start_reports_a_bad_url_or_image_folder_and_starts_nothing()
        Dim form As frmMain = Window(0)
        form.chkOptFtpRetryEnabled.Checked = False
        form.cmdStartStream.PerformClick()
        Assert.Contains("no media", Status())                  ' neither images nor audio

        form.chkJpg.Checked = True
        form.txtJpgFolder.Text = Path.Combine(mSite_str, "no such folder")
        form.TxtFtpHost.Text = "127.0.0.1:2"                   ' no server there
        form.cmdStartStream.PerformClick()
        Assert.True(WaitFor(Function() Status().Contains("disconnected") AndAlso form.mnuCommandStart.Enabled, 15000), Status())

        form.TxtFtpHost.Text = "127.0.0.1:2121"
        form.cmdStartStream.PerformClick()
        Assert.True(WaitFor(Function() Status().Contains("start failed"), 15000), Status())
        Assert.True(WaitFor(Function() form.mnuCommandStart.Enabled, 15000))
        Assert.Empty(Directory.GetFiles(Path.Combine(mSite_str, "live"), "*.DAT"))

        ' a stop while a retry of the connection is pending drops the retry
        form.chkOptFtpRetryEnabled.Checked = True
        form.TxtFtpHost.Text = "127.0.0.1:2"
        form.cmdStartStream.PerformClick()
        Assert.True(WaitFor(Function() Status().Contains("disconnected") AndAlso form.mnuCommandStart.Enabled, 15000), Status())
        CType(GetPrivate(form, "_mServer_obj"), CServer).StopServer()
        Dim tries As Func(Of Integer) = Function() Split(Status(), "connecting (127.0.0.1:2)").Length
        Dim tries_int As Integer = tries()
        WaitFor(Function() False, 5000)                        ' the retry delay is 2 s
        Assert.Equal(tries_int, tries())
    End Sub

    <Fact>
    Public Sub Lost_connection_is_retried_and_the_broadcast_goes_on()
        Dim form As frmMain = Window(3)
        Assert.True(Started(form), Status())
        StopFtp()
        Assert.True(WaitFor(Function() Status().Contains("connection was lost"), 120000), Status())
        File.Delete(Live("index.xml"))
        StartFtp()
        Assert.True(WaitFor(Function() File.Exists(Live("index.xml")), 240000), Status())
        Assert.True(form.mnuCommandStop.Enabled)
    End Sub

    <Fact>
    Public Sub Quit_with_pages_left_ends_after_a_reconnect()
        Dim upload As New CUpload With {.UploadSpeed = 16, .MaxReconnectRetries = 30}
        Dim host As New CFtp.HostInfo With {.hostname_str = "127.0.0.1:2121", .usr_str = "user", .pwd_str = "pass"}
        Assert.True(upload.Connect(host, True, 5000, "live"))
        Dim data_byt(4095) As Byte                              ' 2 s each at 16 Kbps
        For i As Integer = 1 To 3
            Assert.True(upload.Queue(New CStreamPage(data_byt, data_byt.Length, data_byt.Length)))
        Next
        StopFtp()
        Dim quit As Task(Of Boolean) = Task.Run(Function() upload.Quit(False))
        Threading.Thread.Sleep(3000)
        StartFtp()
        Assert.True(quit.Wait(60000))
        Assert.Equal("END", ReadIndex().FirstPage)
    End Sub

    <Fact>
    Public Sub Exit_during_a_broadcast_stops_it_then_closes()
        Dim form As frmMain = Window(2)
        Dim audio_str As String = NewFolder()
        WriteWave(Path.Combine(audio_str, "a.wav"), 44100, 2, Tone(44100, 2, 2))
        form.txtMp3Folder.Text = audio_str
        CallPrivate(form, "set_UI_playback_Mp3", True)         ' local monitoring on
        Assert.True(Started(form), Status())
        form.Close()
        Assert.False(form.IsDisposed)
        Assert.True(WaitFor(Function() form.IsDisposed, 30000))
        Assert.Equal("END", ReadIndex().FirstPage)
    End Sub

    <Fact>
    Public Sub Audio_sources_files_live_tune_and_switching()
        Dim audio_str As String = NewFolder()
        WriteWave(Path.Combine(audio_str, "a.wav"), 22050, 1, Tone(22050, 1, 1))
        WriteWave(Path.Combine(audio_str, "b.wav"), 44100, 2, Tone(44100, 2, 1))
        Process.Start("lame", "--quiet " & Path.Combine(audio_str, "b.wav") & " " & Path.Combine(audio_str, "c.mp3")).WaitForExit()
        Process.Start("oggenc", "--quiet -o " & Path.Combine(audio_str, "d.ogg") & " " & Path.Combine(audio_str, "b.wav")).WaitForExit()
        Dim live_str As String = Path.Combine(audio_str, "live.wav")
        WriteWave(live_str, 32000, 2, Tone(32000, 2, 2))
        Environment.SetEnvironmentVariable("DSOUND_CAPTURE_WAV", live_str)
        Try
            Dim form As frmMain = Window(2)
            form.txtMp3Folder.Text = audio_str
            form.txtMp3Timing.Text = "0"
            Assert.True(Started(form), Status())
            Dim captions As New HashSet(Of String)
            Assert.True(WaitFor(Function() captions.Add(form.lblMp3Caption.Text) AndAlso False OrElse
                                    {"a.wav", "b.wav", "c.mp3", "d.ogg"}.All(Function(n) captions.Contains(n)), 60000), String.Join(",", captions))
            form.cmdReloadMp3.PerformClick()
            Assert.Contains("Audio folder reloaded: 5 files in", Status())

            form.cboAudioSource.SelectedIndex = 3
            Assert.True(WaitFor(Function() form.lblMp3Caption.Text = "TUNE", 10000))
            form.cboAudioSource.SelectedIndex = 1
            Assert.True(WaitFor(Function() form.lblMp3Caption.Text = "LIVE", 10000))
            form.cboAudioSource.SelectedIndex = 0                 ' mute is refused on air
            Assert.Equal(1, form.cboAudioSource.SelectedIndex)

            form.trkInputLevel.Value = 80
            CallPrivate(form, "trkInputLevel_Scroll", form.trkInputLevel, EventArgs.Empty)
            Dim line As DSoundLib.CCaptureDevice = form.cboLiveAudio.SelectedItem
            Assert.True(WaitFor(Function() New MixerLib.AudioMixer.Mixers(True).Recording.UserLines.GetMixerLineByLineId(line.InputNumber).Volume = 52428, 5000))
        Finally
            Environment.SetEnvironmentVariable("DSOUND_CAPTURE_WAV", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Images_from_a_folder_and_its_subfolders_with_preview()
        Dim images_str As String = NewFolder()
        Directory.CreateDirectory(Path.Combine(images_str, "sub"))
        Using bmp As New Drawing.Bitmap(320, 240)
            Dim random As New Random(1)     ' noise, so that the pages fill up quickly
            For x As Integer = 0 To 319
                For y As Integer = 0 To 239
                    bmp.SetPixel(x, y, Drawing.Color.FromArgb(random.Next(&H1000000) Or &HFF000000))
                Next
            Next
            bmp.Save(Path.Combine(images_str, "one.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
            bmp.Save(Path.Combine(images_str, "sub", "two.png"), Drawing.Imaging.ImageFormat.Png)
        End Using
        Dim form As frmMain = Window(3)                         ' with audio the ring fills sooner
        form.chkJpg.Checked = True
        form.txtJpgSpeed.Text = "24"
        form.txtJpgFolder.Text = images_str
        form.chkRecurseJpg.Checked = True
        form.txtJpgTiming.Text = "1"
        form.chkDisplayJpg.Checked = True
        Assert.True(Started(form), Status())
        Dim captions As New HashSet(Of String)
        Assert.True(WaitFor(Function() captions.Add(form.lblJpgCaption.Text) AndAlso False OrElse
                                (captions.Contains("one") AndAlso captions.Contains("two")), 30000), String.Join(",", captions))
        Assert.NotNull(form.picGenImage.Image)
        Assert.Contains("t=""image/jpeg""", File.ReadAllText(Live("index.xml")))
        form.cmdReloadJpg.PerformClick()
        Assert.Contains("Images folder reloaded: 2 files in", Status())
    End Sub

    <Fact>
    Public Sub Local_playback_monitoring_on_off_and_level()
        Dim form As frmMain = Window(3)
        Assert.True(Started(form), Status())
        Dim playback As DSoundLib.CPlayback = GetPrivate(CommonServer.Audio_obj, "mPlayback_obj")
        form.cmdPlayMp3.PerformClick()
        Assert.True(WaitFor(Function() playback.Status = DSoundLib.CPlayback.Stream_Status.PLAYING, 10000))
        form.trkPlaybackLevel.Value = 60
        CallPrivate(form, "trkPlaybackLevel_Scroll", form.trkPlaybackLevel, EventArgs.Empty)
        Dim buffer As Object = GetPrivate(playback, "mBuffer_obj")
        Assert.True(WaitFor(Function() CInt(CallByName(buffer, "Volume", CallType.Get)) = -1000, 5000))
        form.cmdPlayMp3.PerformClick()
        Assert.True(WaitFor(Function() playback.Status = DSoundLib.CPlayback.Stream_Status.STOPPED, 10000))
    End Sub

    <Fact>
    Public Sub Recording_writes_a_wave_file_that_reads_back()
        Dim record_str As String = NewFolder()
        Dim form As frmMain = Window(3)
        form.txtAudioRecordFolder.Text = ""
        Assert.True(Started(form), Status())
        ' no folder: the mistake is reported, recording stays off and the broadcast goes on
        form.cmdAudioRecord.PerformClick()
        Assert.Contains("record folder not found", Status())
        Assert.False(CBool(form.cmdAudioRecord.Tag))
        Assert.True(form.mnuCommandStop.Enabled)

        form.txtAudioRecordFolder.Text = record_str
        form.cmdAudioRecord.PerformClick()
        Assert.True(WaitFor(Function() Directory.GetFiles(record_str, "ibs_*.wav").Length = 1, 5000))
        Threading.Thread.Sleep(2000)
        form.cmdAudioRecord.PerformClick()
        Dim wav_str As String = Directory.GetFiles(record_str)(0)
        Assert.Matches("ibs_\d{4}-\d\d-\d\d_\d\d-\d\d-\d\d\.wav$", wav_str)
        Dim reader As New DSoundLib.CPlayback(New Form)
        Assert.True(WaitFor(Function() reader.OpenInputFile(wav_str) AndAlso reader.StreamInfo.sampling_rate_int = 32000, 5000), reader.ErrorStr)
        Dim data_byt() As Byte = Nothing
        Assert.Equal(CInt(New FileInfo(wav_str).Length - 44), reader.ReadInputFile(100000000, data_byt))
        reader.CloseInputFile()
    End Sub

    <Fact>
    Public Sub Tuner_reports_the_end_when_the_broadcast_stops()
        Dim form As frmMain = Window(3)
        Assert.True(Started(form), Status())
        Dim http As Process = StartProcess("/usr/bin/python3", "-m http.server 8094 --bind 127.0.0.1 -d " & mSite_str)
        Dim tuner As GarveNex.frmMain = Nothing
        Try
            Threading.Thread.Sleep(1000)
            tuner = OpenGarveNex()
            tuner.txtSessionKey.Text = ""
            tuner.txtUrl.Text = "127.0.0.1:8094/live"
            tuner.cmdStart.PerformClick()
            Dim tuner_status As Func(Of String) = Function() String.Join(vbLf, tuner.lstStatus.Items.Cast(Of Object).Select(Function(o) o.ToString))
            Assert.True(WaitFor(Function() tuner_status().Contains(vbTab & "Playing"), 60000), tuner_status())
            form.mnuCommandStop.PerformClick()
            Assert.True(WaitFor(Function() tuner_status().Contains("disconnected (end of broadcast)") AndAlso tuner.cmdStart.Enabled, 60000), tuner_status())
        Finally
            If tuner IsNot Nothing Then tuner.Close()
            http.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Session_key_from_a_settings_file_encrypts_the_page_headers()
        Dim form As frmMain = Window(3)
        Dim set_str As String = Path.Combine(NewFolder(), "key.set")
        form.txtSessionKey.Text = "s3cret"
        CallPrivate(form, "save_settings", set_str)
        form.txtSessionKey.Text = ""
        CallPrivate(form, "load_custom_settings_file", set_str)
        Assert.Equal("s3cret", form.txtSessionKey.Text)
        Assert.False(form.txtSessionKey.Enabled)
        Assert.True(Started(form), Status())
        Dim index As CStreamIndex = ReadIndex()
        Assert.True(index.Encryption)

        Dim page_byt() As Byte = File.ReadAllBytes(Live(index.FirstPage))
        Dim page As New CStreamPage With {.EncryptionKey = "s3cret"}
        page.Buffer = page_byt
        Assert.Equal(0, page.ErrorCode)
        Dim plain As New CStreamPage
        plain.Buffer = page_byt
        Assert.NotEqual(0, plain.ErrorCode)
    End Sub

End Class
