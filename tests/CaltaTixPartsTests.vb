Imports System.IO
Imports System.Windows.Forms
Imports CaltaTix
Imports Xunit

''' <summary>The rules inside the broadcaster's parts and the classes it shares with the tuner.</summary>
<Collection("CaltaTix")>
Public Class CaltaTixPartsTests

    <Fact>
    Public Sub Moving_average_keeps_at_most_its_count()
        Dim average As New CMovingAverage With {.MovingAverageCount = 5}
        For i As Integer = 1 To 5
            average.Add(i)
        Next
        average.MovingAverageCount = 2                  ' lowered below what is stored
        average.Add(6)
        average.Add(7)
        Assert.Equal(2, average.Count)
        Assert.Equal(6.5, average.MovingAverage)
    End Sub

    <Fact>
    Public Sub Resample_and_channel_rules()
        ' neighbouring frames further apart than the Int16 range, upsampled
        Dim square_sht() As Short = {20000, -20000, 20000, -20000, 20000, -20000, 20000, -20000}
        Dim out_sht() As Short = Nothing, count_int As Integer
        Assert.True(CResample.Resample(square_sht, 8, 1, 22050, 44100, out_sht, count_int))
        Assert.True(count_int > 8)
        Assert.InRange(out_sht(1), CShort(-20000), CShort(20000))

        ' one target channel: the samples pass through with their count
        Dim out_sng() As Single = Nothing
        Assert.True(CResample.ToStereo(square_sht, 8, 1, out_sht, count_int))
        Assert.Equal(8, count_int)
        Assert.True(CResample.ToStereo(New Single() {0.5, 0.25}, 2, 1, out_sng, count_int))
        Assert.Equal(2, count_int)
        Assert.True(CResample.ToStereo(New Short() {7, 9}, 2, 2, out_sht, count_int))
        Assert.Equal({7S, 7S, 9S, 9S}, out_sht)
    End Sub

    <Fact>
    Public Sub Pages_without_a_next_file_and_an_index_in_any_culture()
        ' a fresh page and an end page serialize and read back
        Dim begin_page As New CStreamPage With {.NextFile = "00000002.DAT"}
        Dim read As New CStreamPage With {.Buffer = begin_page.Buffer}
        Assert.Equal(0, read.ErrorCode)
        Assert.Equal(CStreamPage.PageTypes.BEGINPAGE, read.PageType)
        Assert.Equal("00000002.DAT", read.NextFile)
        Dim end_page As New CStreamPage With {.PageType = CStreamPage.PageTypes.ENDPAGE}
        read = New CStreamPage With {.Buffer = end_page.Buffer}
        Assert.Equal(0, read.ErrorCode)
        Assert.Equal(CStreamPage.PageTypes.ENDPAGE, read.PageType)

        ' a fractional speed where the decimal separator is a comma
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim index As New CStreamIndex With {.Speed = 0.5!}
            Assert.Equal(0.5!, index.Speed)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub Stream_buffer_clear_drops_the_queued_and_the_partly_read_data()
        Dim buffer As New CStreamBuffer
        Dim out_byt(99) As Byte
        buffer.Input(New Byte() {1, 1, 1, 1})
        buffer.Input(New Byte() {2, 2})
        Assert.Equal(3, buffer.Output(3, out_byt))
        buffer.Clear()
        Assert.Equal(0, buffer.Length)
        buffer.Input(New Byte() {9, 9})
        Assert.Equal(2, buffer.Length)
        Assert.Equal(2, buffer.Output(10, out_byt))
        Assert.Equal({9, 9}, out_byt.Take(2).ToArray)
        Assert.Equal(0, buffer.Length)
    End Sub

    <Fact>
    Public Sub Start_page_template_reports_a_target_that_cannot_be_written()
        Dim template_str As String = Path.Combine(NewFolder(), "t.tpl")
        File.WriteAllText(template_str, "<h1>${title}</h1>" & vbLf)
        Dim editor As New CEditor
        editor("title") = "My radio"
        ' the text is buffered until the target is closed, and there it fails
        Assert.False(editor.Substitute(template_str, "/dev/full"))
        Assert.Contains("could not write target file", editor.ErrorStr)
    End Sub

    <Fact>
    Public Sub Audio_folder_whose_files_all_fail_to_open_reports_it()
        Dim folder_str As String = NewFolder()
        File.WriteAllText(Path.Combine(folder_str, "a.wav"), "not a wave file")
        File.WriteAllText(Path.Combine(folder_str, "b.wav"), "not a wave file")
        CommonServer.Audio_obj = New CAudio(New Form)
        Dim input As New CInputFile
        Assert.True(input.SetSourceFolder(folder_str, False))
        Dim samples_int As Integer, meta As CMetaInfo = Nothing
        Dim read As Task = Task.Run(Sub() input.GetMoreData(samples_int, meta))
        Assert.True(read.Wait(10000))
        Assert.Contains("all audio files are unreadable", input.ErrorStr)
        Assert.Equal(0, samples_int)
    End Sub

    <Fact>
    Public Sub Local_and_tuner_players_pause_after_a_restart()
        CommonServer.Audio_obj = New CAudio(New Form)
        PauseAfterRestart(New CPlay With {.SamplingRate = 22050}, CommonServer.Audio_obj)
        GarveNex.CommonTuner.Audio_obj = New GarveNex.CAudio(New Form)
        PauseAfterRestart(New GarveNex.CPlay With {.SamplingRate = 22050}, GarveNex.CommonTuner.Audio_obj)
    End Sub

    ''' <summary>Either program's player: paused, stopped and started again, it pauses on request.</summary>
    Private Shared Sub PauseAfterRestart(ByVal player As Object, ByVal audio As Object)
        Assert.True(player.StartPlayer())
        player.PlaybackPaused = True
        Assert.True(player.StopPlayer())
        Assert.True(player.StartPlayer())
        Assert.False(player.PlaybackPaused)
        player.PlaybackPaused = True
        Dim playback As DSoundLib.CPlayback = GetPrivate(audio, "mPlayback_obj")
        Assert.Equal(DSoundLib.CPlayback.Stream_Status.PAUSED, playback.Status)
        player.StopPlayer()
    End Sub

End Class
