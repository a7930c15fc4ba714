Imports System.IO
Imports GarveNex
Imports Xunit

''' <summary>A ring of pages and an index, made with the shared classes, served over HTTP.</summary>
<Collection("CaltaTix")>
Public Class CDownloadTests
    Implements IDisposable

    Private Const RING As Integer = 16
    Private ReadOnly mSite_str As String = NewFolder()
    Private ReadOnly mHttp_obj As Process
    Private mEvents As New Concurrent.ConcurrentQueue(Of String)
    Private ReadOnly mPages As New Concurrent.ConcurrentQueue(Of Integer)

    Public Sub New()
        mHttp_obj = StartProcess("/usr/bin/python3", "-m http.server 8089 --bind 127.0.0.1 -d " & mSite_str)
        Assert.True(WaitFor(Function() Listening(8089), 10000))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mHttp_obj.Kill()
        mHttp_obj.WaitForExit()
    End Sub

    Private Sub WritePage(ByVal pagenum_int As Integer, ByVal type As CStreamPage.PageTypes, Optional ByVal key_str As String = "")
        Dim page As CStreamPage
        If type = CStreamPage.PageTypes.DATAPAGE Then
            Dim data_byt(2047) As Byte                        ' the index's DataSize, its page number at the end
            BitConverter.GetBytes(pagenum_int).CopyTo(data_byt, 2044)
            page = New CStreamPage(data_byt, data_byt.Length, data_byt.Length)
        Else
            page = New CStreamPage With {.PageType = type}
        End If
        page.EncryptionKey = key_str
        page.Pagenum = pagenum_int
        page.NextFile = SlotName(pagenum_int + 1)
        File.WriteAllBytes(Path.Combine(mSite_str, SlotName(pagenum_int)), page.Buffer)
    End Sub

    Private Shared Function SlotName(ByVal pagenum_int As Integer) As String
        Return Format((pagenum_int - 1) Mod RING + 1, "00000000") & ".DAT"
    End Function

    Private Sub WriteIndex(ByVal pagenum_int As Integer, Optional ByVal crypt_bool As Boolean = False, Optional ByVal streams As Collection = Nothing)
        Dim index As New CStreamIndex With {.Title = "Test radio", .Speed = 16, .DataSize = 2048, .ServerFilesCount = RING, .Encryption = crypt_bool, .CompCode = "abc", .Streams = streams}
        index.FirstPage = If(pagenum_int = 0, "END", SlotName(pagenum_int))
        index.FirstPageNumber = pagenum_int
        File.WriteAllText(Path.Combine(mSite_str, "index.xml"), index.Xml)
    End Sub

    ''' <summary>The broadcaster's first lap: BEGIN fillers, then data pages, index a third behind.</summary>
    Private Sub WriteRing(Optional ByVal key_str As String = "")
        For p As Integer = 1 To RING
            WritePage(p, If(p <= (RING - 1) * 2 \ 3, CStreamPage.PageTypes.BEGINPAGE, CStreamPage.PageTypes.DATAPAGE), key_str)
        Next
        WriteIndex(RING - (RING - 1) \ 3, key_str <> "")
    End Sub

    Private Function NewDownload(ByVal key_str As String) As CDownload
        Dim download As New CDownload With {.MaxDownloadRetries = 2, .EncryptionKey = key_str}
        AddHandler download.DownloadEvent, Sub(id As CDownload.DownloadEvents, text As String)
                                               mEvents.Enqueue(id.ToString & " " & text)
                                               If id = CDownload.DownloadEvents.PAGE_RECEIVED Then
                                                   mPages.Enqueue(BitConverter.ToInt32(download.GetPage().Buffer, download.GetPage().PageLength - 4))
                                               End If
                                           End Sub
        Return download
    End Function

    Private Shared Function Host() As CDownload.HostInfo
        Return New CDownload.HostInfo With {.hostname_str = "127.0.0.1:8089", .index_url_str = "http://127.0.0.1:8089/index.xml", .usr_str = "", .pwd_str = ""}
    End Function

    <Fact>
    Public Sub Reads_the_index_and_hands_on_the_data_pages_in_order_until_the_end()
        WriteRing()
        Dim download As CDownload = NewDownload("")
        Assert.True(download.Connect(Host(), 5000))
        Assert.Equal("Test radio", download.Title)
        Assert.Equal("abc", download.ServerInstallationCode)
        Assert.Equal(16.0!, download.DownloadSpeed)
        Assert.False(download.Encryption)
        Assert.True(WaitFor(Function() mPages.Count = 6, 10000))
        Assert.Equal({11, 12, 13, 14, 15, 16}, mPages.ToArray)

        ' slot 1 still holds page 1: the reader waits until the broadcaster writes page 17
        Threading.Thread.Sleep(1500)
        Assert.Equal(6, mPages.Count)
        WritePage(17, CStreamPage.PageTypes.DATAPAGE)
        Assert.True(WaitFor(Function() mPages.Count = 7, 10000))
        Assert.True(download.StatsTotalTransfered_lng >= 0)
        Assert.Contains(mEvents, Function(e) e.StartsWith("RECEIVING_DATA"))

        ' live pages of 2048 bytes a second: the speed figure is the index's 16 kbps, the backlog left out
        For p As Integer = 18 To 26
            Threading.Thread.Sleep(1000)
            WritePage(p, CStreamPage.PageTypes.DATAPAGE)
        Next
        Assert.True(WaitFor(Function() mPages.Count = 16, 10000))
        Assert.InRange(download.StatsAverageSpeed, 12.0!, 21.0!)

        WritePage(27, CStreamPage.PageTypes.ENDPAGE)
        Assert.True(WaitFor(Function() mEvents.Contains("DISCONNECTED end of broadcast"), 10000), String.Join("|", mEvents))
        Assert.Single(mEvents.Where(Function(e) e.StartsWith("DISCONNECTED")))
    End Sub

    <Fact>
    Public Sub An_overrun_reader_starts_again_from_the_index_and_an_end_index_ends_it()
        WriteRing()
        ' the broadcaster has gone a lap further: slot 11 holds page 27 when the reader gets there
        WritePage(RING + 11, CStreamPage.PageTypes.DATAPAGE)
        Dim download As CDownload = NewDownload("")
        WriteIndex(11)
        Assert.True(download.Connect(Host(), 5000))
        Assert.True(WaitFor(Function() mEvents.Any(Function(e) e.StartsWith("CONNECTION_TIMEOUT")), 10000), String.Join("|", mEvents))
        File.Delete(Path.Combine(mSite_str, "index.xml"))      ' a failed read of the index is tried again
        Threading.Thread.Sleep(600)
        WriteIndex(0)
        Assert.True(WaitFor(Function() mEvents.Contains("DISCONNECTED end of broadcast"), 15000), String.Join("|", mEvents))
    End Sub

    <Fact>
    Public Sub Demux_takes_two_streams_and_the_end_stops_their_codecs()
        WriteRing()
        Dim streams As New Collection
        For Each type_str As String In {"image/jpeg", "audio/vorbis", "text/plain"}     ' one more than the tuner plays
            streams.Add(New CStreamIndex.StreamInfo With {.media_type_str = type_str, .bandwidth_sng = 32, .sampling_rate_int = 22050, .bitrate_int = 30976})
        Next
        WriteIndex(RING - (RING - 1) \ 3, False, streams)
        CommonTuner.Audio_obj = New CAudio(New Windows.Forms.Form)
        Dim download As CDownload = NewDownload("")
        Assert.True(download.Connect(Host(), 5000))
        Dim demux As New CDemux(download)
        Assert.True(demux.StartDemux())
        Assert.NotNull(demux.Codec("audio/vorbis"))
        Dim playback As DSoundLib.CPlayback = GetPrivate(CommonTuner.Audio_obj, "mPlayback_obj")
        Assert.NotEqual(DSoundLib.CPlayback.Stream_Status.STOPPED, playback.Status)

        WritePage(17, CStreamPage.PageTypes.ENDPAGE)
        Assert.True(WaitFor(Function() mEvents.Contains("DISCONNECTED end of broadcast"), 10000), String.Join("|", mEvents))
        Assert.True(WaitFor(Function() CBool(GetPrivate(demux.Codec("image/jpeg"), "mQuitting_bool")), 5000))
        Assert.Equal(DSoundLib.CPlayback.Stream_Status.STOPPED, playback.Status)
    End Sub

    <Fact>
    Public Sub No_stream_a_wrong_key_and_quit_are_reported()
        Dim download As CDownload = NewDownload("")
        Assert.False(download.Connect(Host(), 5000))             ' no index.xml there
        Assert.Contains(mEvents, Function(e) e.StartsWith("DISCONNECTED "))

        WriteRing("right")
        mEvents = New Concurrent.ConcurrentQueue(Of String)
        download = NewDownload("wrong")
        Assert.True(download.Connect(Host(), 5000))
        Assert.True(download.Encryption)
        Assert.True(WaitFor(Function() mEvents.Any(Function(e) e.StartsWith("DISCONNECTED invalid page")), 15000), String.Join("|", mEvents))
        Assert.Empty(mPages)

        mEvents = New Concurrent.ConcurrentQueue(Of String)
        download = NewDownload("right")
        Assert.True(download.Connect(Host(), 5000))
        Assert.True(WaitFor(Function() mPages.Count = 6, 10000))
        download.Quit()
        Assert.Equal("DISCONNECTED ", mEvents.Last)
        Threading.Thread.Sleep(1500)
        Assert.Single(mEvents.Where(Function(e) e.StartsWith("DISCONNECTED")))
    End Sub

End Class
