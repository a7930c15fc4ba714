Imports System.IO
Imports System.Windows.Forms
Imports GarveNex
Imports Xunit

''' <summary>
''' A broadcast that the CaltaTix program (its own process) uploads through a real FTP server to
''' a folder that a real HTTP server serves, both on 127.0.0.1; session key "k3y".
''' </summary>
Public Class LiveBroadcast
    Implements IDisposable

    Public ReadOnly Site As String = NewFolder()
    Private ReadOnly mProcesses As New List(Of Process)

    Public Sub New()
        Dim media_str As String = NewFolder()
        For Each name_str As String In {"a.wav", "b.wav"}
            WriteWave(Path.Combine(media_str, name_str), 44100, 2, Tone(44100, 2, 3, If(name_str = "a.wav", 440, 660)))
        Next
        Using bmp As New Drawing.Bitmap(320, 240)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
                g.Clear(Drawing.Color.SteelBlue)
            End Using
            bmp.Save(Path.Combine(media_str, "picture.jpg"), Drawing.Imaging.ImageFormat.Jpeg)
        End Using
        UseAsEntryAssembly()
        Dim preset As New CaltaTix.CPreset
        preset.LoadPreset(3)                                ' Audio + images, MQ (96 Kbps)
        With preset
            .Url = "127.0.0.1:2123/live" : .FtpUser = "user" : .FtpPassword = "pass" : .FtpPassiveMode = True
            .AudioSource = 2 : .Mp3Folder = media_str : .Mp3Timing = 0 : .Mp3Volume = 50 : .LiveAudioInputLevel = 50
            .Jpg = True : .JpgFolder = media_str : .JpgTiming = 2
            .SessionKey = "k3y" : .IdxTitle = "Test radio"
        End With
        Dim set_str As String = Path.Combine(media_str, "broadcast.set")
        Assert.True(preset.SaveSettings(set_str))

        Start("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p 2123 -w -u user -P pass -d " & Site)
        Start("/usr/bin/python3", "-m http.server 8090 --bind 127.0.0.1 -d " & Site)
        Start("mono", "CaltaTix.exe /use:" & set_str & " /start")
        Assert.True(WaitFor(Function() File.Exists(Path.Combine(Site, "live", "index.xml")), 240000))
    End Sub

    Public Function Start(ByVal file_str As String, ByVal args_str As String) As Process
        Dim process_obj As Process = StartProcess(file_str, args_str)
        mProcesses.Add(process_obj)
        Threading.Thread.Sleep(1000)
        Return process_obj
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each process_obj As Process In mProcesses
            If Not process_obj.HasExited Then process_obj.Kill()
        Next
    End Sub

End Class


<Collection("CaltaTix")>
Public Class TunerTests
    Implements IClassFixture(Of LiveBroadcast), IDisposable

    Private ReadOnly mLive_obj As LiveBroadcast
    Private mForm_obj As frmMain

    Public Sub New(ByVal live_obj As LiveBroadcast)
        mLive_obj = live_obj
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mForm_obj IsNot Nothing AndAlso Not mForm_obj.IsDisposed Then mForm_obj.Close()
    End Sub

    Private Function Status() As String
        Return String.Join(vbLf, mForm_obj.lstStatus.Items.Cast(Of Object).Select(Function(o) o.ToString))
    End Function

    Private Function Tune(ByVal url_str As String, ByVal key_str As String) As frmMain
        mForm_obj = OpenGarveNex()
        mForm_obj.txtSessionKey.Text = key_str
        mForm_obj.txtUrl.Text = url_str
        mForm_obj.cmdStart.PerformClick()
        Return mForm_obj
    End Function

    Private Function Playing() As Boolean
        Return WaitFor(Function() Status().Contains(vbTab & "Playing"), 60000)
    End Function

    <Fact>
    Public Sub Tune_by_url_plays_the_audio_and_shows_the_images_and_properties()
        Dim form As frmMain = Tune("127.0.0.1:8090/live", "k3y")
        Assert.True(Playing(), Status())
        Assert.Contains("Buffering...", Status())
        Assert.Equal("GarveNex Test radio", form.Text)
        Assert.True(WaitFor(Function() form.sbpMessage.Text = "Playing a" OrElse form.sbpMessage.Text = "Playing b", 30000), form.sbpMessage.Text)
        Assert.True(WaitFor(Function() form.picDisplay.Image IsNot Nothing AndAlso form.lblCaption.Text = "picture", 30000))
        Assert.True(form.picProtected.Visible)
        Dim index As New CStreamIndex
        index.Xml = File.ReadAllText(Path.Combine(mLive_obj.Site, "live", "index.xml"))
        Dim audio As CStreamIndex.StreamInfo = index.Streams("audio/vorbis")
        Assert.Equal(CStr(audio.bandwidth_sng), form.lblStatusAudioBandwidth.Text)
        Assert.Equal(CStr(audio.sampling_rate_int), form.lblStatusAudioSampling.Text)
        Dim image As CStreamIndex.StreamInfo = index.Streams("image/jpeg")
        Assert.Equal(image.width_int & " x " & image.height_int, form.lblStatusImgSize.Text)
        Assert.True(CLng(form.sbpTotalTransfered.Text) > 0)
        Dim playback As DSoundLib.CPlayback = GetPrivate(CommonTuner.Audio_obj, "mPlayback_obj")
        Assert.True(WaitFor(Function() playback.Status = DSoundLib.CPlayback.Stream_Status.PLAYING, 10000))

        ' a URL where no stream is
        form.cmdStop.PerformClick()
        Assert.True(WaitFor(Function() form.cmdStart.Enabled, 10000))
        form.txtUrl.Text = "127.0.0.1:8090/nothing"
        form.cmdStart.PerformClick()
        Assert.True(WaitFor(Function() form.cmdStart.Enabled AndAlso Status().Contains("404) File not found. at http://127.0.0.1:8090/nothing/index.xml)"), 30000), Status())
    End Sub

    <Fact>
    Public Sub A_wrong_or_empty_session_key_is_reported()
        For Each key_str As String In {"wrong", ""}
            Dim form As frmMain = Tune("127.0.0.1:8090/live", key_str)
            Assert.True(WaitFor(Function() Status().Contains("disconnected (invalid page"), 30000), Status())
            Assert.True(form.cmdStart.Enabled)
            form.Close()
        Next
    End Sub

    <Fact>
    Public Sub Volume_and_mute_reach_the_sound_device()
        Dim form As frmMain = Tune("127.0.0.1:8090/live", "k3y")
        Assert.True(Playing(), Status())
        Dim playback As DSoundLib.CPlayback = GetPrivate(CommonTuner.Audio_obj, "mPlayback_obj")
        Assert.True(WaitFor(Function() GetPrivate(playback, "mBuffer_obj") IsNot Nothing, 10000))
        Dim volume As Func(Of Integer) = Function() CInt(CallByName(GetPrivate(playback, "mBuffer_obj"), "Volume", CallType.Get))
        form.trkVolume.Value = 60
        CallPrivate(form, "trkVolume_Scroll", form.trkVolume, EventArgs.Empty)
        Assert.True(WaitFor(Function() volume() = -1000, 5000), CStr(volume()))
        form.cmdMute.PerformClick()
        Assert.False(CBool(form.cmdMute.Tag))
        Assert.True(WaitFor(Function() playback.Status <> DSoundLib.CPlayback.Stream_Status.PLAYING OrElse volume() <= -6000, 10000), CStr(volume()))
        form.cmdMute.PerformClick()
        Assert.True(WaitFor(Function() playback.Status = DSoundLib.CPlayback.Stream_Status.PLAYING AndAlso volume() = -1000, 10000), CStr(volume()))
    End Sub

    <Fact>
    Public Sub Zoom_resizes_the_picture_and_the_window()
        Dim form As frmMain = Tune("127.0.0.1:8090/live", "k3y")
        Assert.True(Playing(), Status())
        Assert.True(form.cmdScale200.Visible)
        Dim sizes As New List(Of Integer)
        For Each button As Button In {form.cmdScale050, form.cmdScale100, form.cmdScale150, form.cmdScale200}
            button.PerformClick()
            Application.DoEvents()
            sizes.Add(form.grpDisplay.Width)
        Next
        Dim width_int As Integer = CType(GetPrivate(form, "_mCodecJpg_obj"), CodecJpg).Width
        Assert.Equal(width_int + 2 * form.picDisplay.Left, sizes(1))
        Assert.Equal(CInt(width_int * 1.414!) + 2 * form.picDisplay.Left, sizes(3))
        Assert.True(sizes(0) < sizes(1) AndAlso sizes(1) < sizes(2) AndAlso sizes(2) < sizes(3))
        Assert.True(form.Width > sizes(3))
    End Sub

    <Fact>
    Public Sub Stop_and_closing_while_playing()
        Dim form As frmMain = Tune("127.0.0.1:8090/live", "k3y")
        Assert.True(Playing(), Status())
        form.cmdStop.PerformClick()
        Assert.True(WaitFor(Function() form.cmdStart.Enabled, 10000))
        Assert.Contains("disconnecting...", Status())

        form.cmdStart.PerformClick()
        Assert.True(Playing(), Status())
        form.Close()
        Assert.True(WaitFor(Function() form.IsDisposed, 10000))
    End Sub

    <Fact>
    Public Sub Command_line_url_starts_tuning_at_launch()
        Dim requests As New Concurrent.ConcurrentQueue(Of String)
        Dim http As Process = mLive_obj.Start("/usr/bin/python3", "-m http.server 8091 --bind 127.0.0.1 -d " & mLive_obj.Site)
        AddHandler http.ErrorDataReceived, Sub(s, e) requests.Enqueue(e.Data)
        Dim tuner As Process = mLive_obj.Start("mono", "GarveNex.exe bstp://127.0.0.1:8091/live")
        Try
            Assert.True(WaitFor(Function() requests.Any(Function(r) r IsNot Nothing AndAlso r.Contains(".DAT HTTP")), 60000), String.Join(vbLf, requests))
            Assert.Contains(requests, Function(r) r IsNot Nothing AndAlso r.Contains("GET /live/index.xml"))
        Finally
            tuner.Kill()
            http.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub Ping_admits_refuses_and_repeats_after_the_period()
        ' a copy of the site whose index names the management server stand-in
        Dim copy_str As String = NewFolder()
        For Each file_str As String In Directory.GetFiles(Path.Combine(mLive_obj.Site, "live"))
            File.Copy(file_str, Path.Combine(copy_str, Path.GetFileName(file_str)))
        Next
        Dim index_str As String = Path.Combine(copy_str, "index.xml")
        File.WriteAllText(index_str, File.ReadAllText(index_str).Replace("<stat></stat>", "<stat>http://127.0.0.1:8093/ping.php</stat>"))
        Dim stand_in_str As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "stubs", "management_server.py")
        mLive_obj.Start("/usr/bin/python3", "-m http.server 8092 --bind 127.0.0.1 -d " & copy_str)

        Dim pings As New Concurrent.ConcurrentQueue(Of String)
        Dim manager As Process = mLive_obj.Start("/usr/bin/python3", stand_in_str & " 8093 --period 30")
        AddHandler manager.OutputDataReceived, Sub(s, e) pings.Enqueue(e.Data)
        Dim form As frmMain = Tune("127.0.0.1:8092", "k3y")
        Assert.True(Playing(), Status())
        Assert.True(WaitFor(Function() pings.Any(Function(p) p IsNot Nothing AndAlso p.Contains("cs=2") AndAlso p.Contains("st=Test radio") AndAlso p.EndsWith("accepted=1")), 5000), String.Join(vbLf, pings))
        Assert.True(WaitFor(Function() pings.Any(Function(p) p IsNot Nothing AndAlso p.Contains("cs=3")), 45000), String.Join(vbLf, pings))
        form.Close()
        manager.Kill()

        manager = mLive_obj.Start("/usr/bin/python3", stand_in_str & " 8093 --refuse")
        form = Tune("127.0.0.1:8092", "k3y")
        Assert.True(WaitFor(Function() form.cmdStart.Enabled, 30000))
        Assert.Contains("connection refused: ", Status())
        Assert.DoesNotContain(vbTab & "Playing", Status())
    End Sub

End Class
