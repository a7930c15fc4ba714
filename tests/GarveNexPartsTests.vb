Imports System.Windows.Forms
Imports GarveNex
Imports Xunit

''' <summary>The rules inside the tuner's parts.</summary>
<Collection("CaltaTix")>
Public Class GarveNexPartsTests

    <Fact>
    Public Sub Picture_codec_with_a_long_queue_and_after_stop_and_restart()
        Dim codec As New CodecJpg
        codec.StartCodec()
        codec.PlaybackPaused = False
        For i As Integer = 1 To 150                      ' more than the speed-up can shorten
            codec.Input(New CDemux.Packet With {.duration_int = 1000})
        Next
        codec.Output()
        codec.StopCodec()
        codec.StopCodec()
        codec.Output()                                   ' a late event after the stop
        codec.StartCodec()
        codec.PlaybackPaused = False
        codec.Input(New CDemux.Packet With {.duration_int = 100})
        codec.Output()
        codec.StopCodec()
    End Sub

    <Fact>
    Public Sub Progress_bar_with_an_empty_range()
        Dim bar As New CProgress With {.Width = 100, .Height = 10}
        bar.Maximum = 0
        bar.Value = 5
        Assert.Equal(0, bar.Value)
        Using bmp As New Drawing.Bitmap(100, 10), g As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)
            CallPrivate(bar, "OnPaint", New PaintEventArgs(g, bar.ClientRectangle))
        End Using
    End Sub

    <Fact>
    Public Sub Hex_dump_of_a_range_ends_with_its_last_bytes()
        Dim data_byt(31) As Byte
        For i As Integer = 0 To 31
            data_byt(i) = CByte(i)
        Next
        Dim dump_str As String = Common.HexDump(data_byt, 0, 20)
        Assert.Equal(2, dump_str.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Length)
        Assert.Contains("10 11 12 13 ", dump_str)
    End Sub

    <Fact>
    Public Sub Ping_answer_with_missing_fields_is_invalid()
        Dim listener As New Net.HttpListener
        listener.Prefixes.Add("http://127.0.0.1:8095/")
        listener.Start()
        Task.Run(Sub()
                     Try
                         Do
                             Dim context As Net.HttpListenerContext = listener.GetContext()
                             Dim answer_byt() As Byte = Text.Encoding.ASCII.GetBytes("1.0;1")   ' no period, no redirect
                             context.Response.ContentLength64 = answer_byt.Length
                             context.Response.OutputStream.Write(answer_byt, 0, answer_byt.Length)
                             context.Response.Close()
                         Loop
                     Catch ex As Exception                 ' the listener has stopped
                     End Try
                 End Sub)
        Try
            Dim ping As New CPing With {.PingURL = "http://127.0.0.1:8095/ping.php"}
            Assert.False(ping.Ping())
            Assert.Contains("invalid response", ping.ErrorStr)
            Assert.False(ping.ConnectionAccepted)
        Finally
            listener.Stop()
        End Try
    End Sub

End Class
