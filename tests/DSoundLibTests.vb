Imports System.IO
Imports System.Windows.Forms
Imports DSoundLib
Imports Xunit

Public Class DSoundLibTests

    <Fact>
    Public Sub Devices_list_select_and_set_level()
        Dim devices As New CDevices
        Assert.False(devices.SetInputVolume(50))    ' nothing selected yet

        Dim lines As ArrayList = devices.GetCaptureDevices()
        Assert.Equal(3, lines.Count)
        Dim line_in As CCaptureDevice = lines(1)
        Assert.Equal("Line In / Stand-in Recording Mixer", line_in.ToString)

        Assert.True(devices.SelectInput(line_in))
        Assert.Same(line_in, devices.SelectedInput)
        Assert.True(devices.SetInputVolume(50))
        Assert.True(devices.SetInputVolume(150))

        Dim mixer_lines = New MixerLib.AudioMixer.Mixers(True).Recording.UserLines
        Assert.True(mixer_lines.GetMixerLineByLineId(line_in.InputNumber).Selected)
        Assert.Equal(65535, mixer_lines.GetMixerLineByLineId(line_in.InputNumber).Volume)
        Assert.False(mixer_lines(0).Selected)

        Assert.False(devices.SelectInput(New CCaptureDevice("none", 0, 99UI)))
        Assert.Null(devices.SelectedInput)
    End Sub

    <Fact>
    Public Sub Capture_to_delegate_and_to_wave_file()
        Dim folder_str As String = NewFolder()
        Dim source_byt() As Byte = Tone(22050, 2, 3)
        WriteWave(Path.Combine(folder_str, "in.wav"), 22050, 2, source_byt)
        Environment.SetEnvironmentVariable("DSOUND_CAPTURE_WAV", Path.Combine(folder_str, "in.wav"))
        Try
            Dim capture As New CCapture
            Assert.True(capture.IsFormatSupported(44100, 2, 16))
            Assert.False(capture.IsFormatSupported(8000, 1, 8))
            Assert.False(capture.IsFormatSupported(96000, 2, 16))

            ' to a delegate: the pieces come in order, as the source gave them
            Dim got As New MemoryStream
            Assert.True(capture.OpenInputDevice(22050, 16, 2, Function(n As Integer, ByRef b() As Byte)
                                                                   got.Write(b, 0, n)
                                                                   Return True
                                                               End Function))
            Assert.True(capture.BeginCapture())
            Assert.False(capture.BeginCapture())
            Assert.True(WaitFor(Function() got.Length >= 22048, 3000))
            Assert.True(capture.EndCapture())
            Assert.Equal(CCapture.Stream_Status.STOPPED, capture.Status)
            Assert.Equal(0, got.Length Mod 11024)
            Assert.Equal(source_byt.Take(CInt(got.Length)).ToArray, got.ToArray)

            ' to a wave file, which CPlayback's reader reads back
            Dim wav_str As String = Path.Combine(folder_str, "out.wav")
            Assert.True(capture.OpenInputDevice(22050, 16, 2, AddressOf capture.WriteOutputFile))
            Assert.True(capture.OpenOutputFile(wav_str))
            Assert.True(capture.BeginCapture())
            Threading.Thread.Sleep(700)
            capture.EndCapture()
            capture.CloseOutputFile()

            Dim player As New CPlayback(New Form)
            Assert.True(player.OpenInputFile(wav_str))
            Assert.Equal(2, player.StreamInfo.channels_int)
            Assert.Equal(22050, player.StreamInfo.sampling_rate_int)
            Dim data_byt() As Byte = Nothing
            Dim read_int As Integer = player.ReadInputFile(1000000, data_byt)
            player.CloseInputFile()
            Assert.Equal(read_int, CInt(New FileInfo(wav_str).Length - 44))
            Assert.True(read_int >= 11024)
            Assert.Equal(source_byt.Take(read_int).ToArray, data_byt)   ' a new buffer starts the source again

            ' a chunk after the samples is not read as samples
            Dim tail_str As String = Path.Combine(folder_str, "tail.wav")
            WriteWave(tail_str, 8000, 1, Tone(8000, 1, 0.1))
            Using tail As New FileStream(tail_str, FileMode.Append)
                tail.Write(Text.Encoding.ASCII.GetBytes("LIST" & ChrW(4) & ChrW(0) & ChrW(0) & ChrW(0) & "INFO"), 0, 12)
            End Using
            Assert.True(player.OpenInputFile(tail_str))
            Assert.Equal(1600, player.ReadInputFile(1000000, data_byt))
            Assert.Equal(0, player.ReadInputFile(1000000, data_byt))
            player.CloseInputFile()
        Finally
            Environment.SetEnvironmentVariable("DSOUND_CAPTURE_WAV", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub Playback_of_file_with_pause_volume_and_end()
        Dim folder_str As String = NewFolder()
        Dim player As New CPlayback(New Form)
        Assert.False(player.OpenInputFile(Path.Combine(folder_str, "missing.wav")))
        Assert.Contains("not found", player.ErrorStr)
        Assert.False(player.SetOutputVolume(50))    ' no output device yet

        ' a short file plays to its end by itself
        WriteWave(Path.Combine(folder_str, "short.wav"), 8000, 1, Tone(8000, 1, 0.3))
        Assert.True(player.OpenInputFile(Path.Combine(folder_str, "short.wav")))
        Assert.Equal(0, player.ErrorCode)
        Assert.True(player.OpenOutputDevice(8000, 16, 1, AddressOf player.ReadInputFile))
        Assert.True(player.SetOutputVolume(50))
        Assert.True(player.BeginPlayback())
        Assert.Equal(CPlayback.Stream_Status.PLAYING, player.Status)
        Assert.True(player.PausePlayback())
        Assert.Equal(CPlayback.Stream_Status.PAUSED, player.Status)
        Threading.Thread.Sleep(1200)
        Assert.Equal(CPlayback.Stream_Status.PAUSED, player.Status)   ' a paused buffer does not move
        Assert.True(player.BeginPlayback())
        Assert.True(WaitFor(Function() player.Status = CPlayback.Stream_Status.STOPPED, 4000))
        player.CloseInputFile()

        ' a file longer than the buffer: the last second written still plays before the stop
        WriteWave(Path.Combine(folder_str, "long.wav"), 8000, 1, Tone(8000, 1, 3))
        Assert.True(player.OpenInputFile(Path.Combine(folder_str, "long.wav")))
        Assert.True(player.OpenOutputDevice(8000, 16, 1, AddressOf player.ReadInputFile))
        Assert.True(player.BeginPlayback())
        Threading.Thread.Sleep(2600)
        Assert.Equal(CPlayback.Stream_Status.PLAYING, player.Status)
        Assert.True(WaitFor(Function() player.Status = CPlayback.Stream_Status.STOPPED, 3000))
        player.CloseInputFile()

        ' PCM from a ReadMore delegate, ended while playing
        Dim asked_int As Integer = 0
        Assert.True(player.OpenOutputDevice(8000, 16, 2, Function(n As Integer, ByRef b() As Byte)
                                                             asked_int += n
                                                             ReDim b(n - 1)
                                                             Return n
                                                         End Function))
        Assert.True(player.BeginPlayback())
        Assert.True(WaitFor(Function() asked_int > 2 * 32000, 3000))   ' refilled after the first half
        Assert.True(player.EndPlayback())
        Assert.Equal(CPlayback.Stream_Status.STOPPED, player.Status)
        Assert.False(player.EndPlayback())

        ' a new start plays from the start of the buffer, where the new data is
        Assert.True(player.BeginPlayback())
        Assert.InRange(CInt(CallByName(GetPrivate(player, "mBuffer_obj"), "PlayPosition", CallType.Get)), 0, 4000)
        Assert.True(player.EndPlayback())
    End Sub

    <Fact>
    Public Sub Compressed_files_are_decoded_to_wave()
        Dim folder_str As String = NewFolder()
        Dim wav_str As String = Path.Combine(folder_str, "in.wav")
        WriteWave(wav_str, 44100, 2, Tone(44100, 2, 1))
        Process.Start("lame", "--quiet " & wav_str & " " & Path.Combine(folder_str, "a.mp3")).WaitForExit()
        Process.Start("oggenc", "--quiet -o " & Path.Combine(folder_str, "a.ogg") & " " & wav_str).WaitForExit()
        Assert.True(CCompressedReader.Supported("x.MP3"))
        Assert.False(CCompressedReader.Supported("x.wav"))

        For Each name_str As String In {"a.mp3", "a.ogg"}
            Dim player As New CPlayback(New Form)
            Assert.True(player.OpenInputFile(Path.Combine(folder_str, name_str)), player.ErrorStr)
            Assert.Equal(44100, player.StreamInfo.sampling_rate_int)
            Assert.Equal(2, player.StreamInfo.channels_int)
            Dim data_byt() As Byte = Nothing
            Assert.True(player.ReadInputFile(1000000, data_byt) > 150000)
            player.CloseInputFile()
        Next

        Dim reader As New CCompressedReader
        Dim done As New Threading.ManualResetEvent(False)
        Dim result_bool As Boolean = False
        Dim target_str As String = Path.Combine(folder_str, "b.wav")
        AddHandler reader.Decoded, Sub(src As String, trg As String, ok As Boolean)
                                       result_bool = ok AndAlso trg = target_str
                                       done.Set()
                                   End Sub
        reader.DecodeAsync(Path.Combine(folder_str, "a.ogg"), target_str)
        Assert.True(done.WaitOne(30000))
        Assert.True(result_bool)
        Assert.True(New FileInfo(target_str).Length > 150000)

        ' a file that the decoder cannot read is a failure
        File.WriteAllText(Path.Combine(folder_str, "bad.ogg"), "not a vorbis file")
        done.Reset()
        reader.DecodeAsync(Path.Combine(folder_str, "bad.ogg"), target_str)
        Assert.True(done.WaitOne(30000))
        Assert.False(result_bool)
        Assert.Contains("exit code", reader.ErrorStr)

        ' a missing file is reported by the reader, a missing decoder by CCompressedReader
        Dim player2 As New CPlayback(New Form)
        Assert.False(player2.OpenInputFile(Path.Combine(folder_str, "missing.mp3")))
        Assert.NotEqual(0, player2.ErrorCode)
        Dim lame_str As String = Path.Combine(My.Application.Info.DirectoryPath, "lame.exe")
        File.Move(lame_str, lame_str & ".off")
        Try
            reader.Decode(Path.Combine(folder_str, "a.mp3"))
            Assert.Equal(-1, reader.ErrorCode)
            Assert.Contains("cannot start lame.exe", reader.ErrorStr)
        Finally
            File.Move(lame_str & ".off", lame_str)
        End Try
    End Sub

End Class
