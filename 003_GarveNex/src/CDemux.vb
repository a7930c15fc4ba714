' Turns pages delivered by a CDownload into per-stream segment queues and drives a buffering state
' for playback. StartDemux builds one CDemuxOutput per advertised stream and starts its codec.
' From then on, each PAGE_RECEIVED event from the transfer object updates a pause/resume state
' machine and parses the page's binary layout with deserialize_page. Each segment is fed to its
' stream's adapter through Input, and every adapter is then asked to Output complete packets to
' its codec. A DISCONNECTED event or StopDemux sets the stopped flag, which makes the handler
' ignore further pages and cuts a running page walk short; errors are recorded in mError_int and
' mError_str rather than thrown.
Imports System.Threading.Monitor
Imports System.BitConverter

Friend Class CDemux
    ''' <summary>
    ''' States reported through DemuxEvent: IDLE until the first page arrives, BUFFERING while first
    ''' filling, RUNNING while playing, and LOW_BUFFER after a running stream drained; the
    ''' transitions are decided in the DownloadEvent handler.
    ''' </summary>
    Public Enum DemuxEvents
        IDLE
        LOW_BUFFER
        BUFFERING
        RUNNING
    End Enum

    Public Enum CodecEvents
        DATA_AVAILABLE
    End Enum

    Public Event DemuxEvent(ByVal id_event_int As DemuxEvents, ByVal text_str As String)

    ''' <summary>
    ''' One entry of a stream's segment list together with its payload; stream_id_int is the adapter
    ''' slot it is routed to, and data_byt stays Nothing for NULLSEG, whose length only feeds packet
    ''' duration.
    ''' </summary>
    Public Structure Segment
        Dim stream_id_int As Integer 'input
        Dim type_int As Seg_types 'seg_type
        Dim length_int As Integer 'seg_length
        Dim data_byt() As Byte
    End Structure

    ''' <summary>
    ''' Unit handed to a codec: one SINGLEDATASEG, one zero-length NULLSEG, or a
    ''' FIRSTDATASEG..LASTDATASEG run joined together; duration_int sums the transmission time of
    ''' its parts at the stream bandwidth.
    ''' </summary>
    Public Structure Packet
        Dim duration_int As Integer 'milliseconds
        Dim length_int As Integer
        Dim data_byt() As Byte
    End Structure


    Public Shared Trace_obj As New TraceSwitch("CDemux", "CDemux")


    Private mError_int As Integer
    Private mError_str As String
    ''' <summary>
    ''' True from construction until StartDemux succeeds and again after StopDemux; while it is
    ''' True, download events are ignored.
    ''' </summary>
    Private mStopped_bool As Boolean

    Private WithEvents mTransfer_obj As CDownload
    ''' <summary>
    ''' Indexed by stream id; a slot stays Nothing until StartDemux fills it, and slots past the
    ''' advertised stream count stay Nothing.
    ''' </summary>
    Private mAdapters_obj(MAX_STREAMS - 1) As CDemuxOutput


    Public Sub New(ByVal transfer_obj As CDownload)
        Dim i As Integer

        Me.mTransfer_obj = transfer_obj

        For i = 0 To MAX_STREAMS - 1
            mAdapters_obj(i) = Nothing
        Next i

        mStopped_bool = True
    End Sub

    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return Me.mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ' Text is only reported while a nonzero code is set; set_error uses -1 when no code is
            ' given, so any error set here yields its text.
            Return CStr(IIf(Me.mError_int <> 0, _
                Me.mError_str, ""))
        End Get
    End Property

    Default Public ReadOnly Property Adapter(ByVal stream_id_int As Integer) _
            As CDemuxOutput
        Get
            ' No range check: an index outside the array throws IndexOutOfRangeException, and an
            ' unused slot returns Nothing.
            Return mAdapters_obj(stream_id_int)
        End Get
    End Property

    Public ReadOnly Property Codec(ByVal media_type_str As String) As ICodec
        Get
            Dim i As Integer
            Dim codec_obj As ICodec

            codec_obj = Nothing
            ' Takes the codec of the lowest-numbered adapter whose media type matches exactly;
            ' Nothing when no adapter matches.
            For i = 0 To MAX_STREAMS - 1
                If mAdapters_obj(i) IsNot Nothing AndAlso _
                        mAdapters_obj(i).MediaType = media_type_str Then
                    codec_obj = mAdapters_obj(i).Codec
                    Exit For
                End If
            Next i

            Return codec_obj
        End Get
    End Property

    Public Function StartDemux() As Boolean
        Dim ok_bool As Boolean
        Dim collection_obj As Collection
        Dim stream_info_struct As CStreamIndex.StreamInfo
        Dim i As Integer

        ok_bool = False

        Call clear_error()

        collection_obj = Me.mTransfer_obj.Streams
        ' A missing or empty stream collection fails without touching the adapters and leaves the
        ' demuxer stopped.
        If collection_obj Is Nothing OrElse collection_obj.Count = 0 Then
            Call set_error("StartDemux", "missing streams info")
        Else
            ' Streams beyond the two adapter slots are left out, as deserialize_page leaves them.
            For i = 0 To Math.Min(collection_obj.Count, mAdapters_obj.Length) - 1
                ' The Collection is 1-based, hence i + 1 for adapter slot i.
                stream_info_struct = CType(collection_obj(i + 1), _
                    CStreamIndex.StreamInfo)
                ' The media type given here fixes the codec class; the setters below forward
                ' quality and size only to a JPG codec, and sampling rate and bitrate only to a
                ' Vorbis one.
                mAdapters_obj(i) = new_adapter(i, _
                    stream_info_struct.bandwidth_sng, _
                    stream_info_struct.media_type_str)
                mAdapters_obj(i).Quality = stream_info_struct.quality_sng
                mAdapters_obj(i).Width = stream_info_struct.width_int
                mAdapters_obj(i).Height = stream_info_struct.height_int
                mAdapters_obj(i).SamplingRate = stream_info_struct.sampling_rate_int
                mAdapters_obj(i).Bitrate = stream_info_struct.bitrate_int
                ' Codecs are started before mStopped_bool is cleared below, so the DownloadEvent
                ' handler, which checks that flag, only feeds adapters whose codecs were started.
                mAdapters_obj(i).Codec.StartCodec()
            Next i

            mStopped_bool = False
            ok_bool = True
        End If

        Return ok_bool
    End Function

    Public Function StopDemux() As Boolean
        Dim ok_bool As Boolean
        Dim adapter_obj As CDemuxOutput
        Dim i As Integer

        ok_bool = True

        ' Only the first call after a start stops the codecs; repeated calls return True and do
        ' nothing. Adapters are kept, so Adapter and Codec still answer after stopping.
        If Not Me.mStopped_bool Then
            mStopped_bool = True

            For i = 0 To MAX_STREAMS - 1
                adapter_obj = mAdapters_obj(i)
                If adapter_obj IsNot Nothing AndAlso _
                        adapter_obj.Codec IsNot Nothing Then
                    adapter_obj.Codec.StopCodec()
                End If
            Next i
        End If

        Return ok_bool
    End Function

    Private Sub mTransfer_obj_DownloadEvent(ByVal id_event_int As CDownload.DownloadEvents, ByVal text_str As String) Handles mTransfer_obj.DownloadEvent
        ' Static local, kept per instance across pages; StartDemux does not reset it, so a
        ' restarted demuxer continues from the state it had when stopped.
        Static last_event_int As DemuxEvents = DemuxEvents.IDLE
        Dim page_obj As CStreamPage
        Dim event_int As DemuxEvents
        Dim i As Integer

        If Not Me.mStopped_bool Then

            Select Case id_event_int
                Case CDownload.DownloadEvents.DISCONNECTED
                    ' Ends page processing and stops the codecs; later events are ignored until
                    ' StartDemux runs again.
                    Call StopDemux()

                Case CDownload.DownloadEvents.PAGE_RECEIVED
                    event_int = DemuxEvents.IDLE

                    If last_event_int = DemuxEvents.IDLE Then
                        ' On the first page every codec is paused, so playback waits for
                        ' buffering.
                        Call adapters_playback_paused(True)
                    End If

                    ' Hysteresis: from IDLE, BUFFERING or LOW_BUFFER playback resumes only when
                    ' every buffer level has reached 1, while once RUNNING it pauses only when
                    ' some level is exactly 0. For example, levels 0.4 and 1.0 keep playback going
                    ' after RUNNING but keep it paused after LOW_BUFFER.
                    Select Case last_event_int
                        Case Is <> DemuxEvents.RUNNING
                            If adapters_buffers_full() Then
                                Call adapters_playback_paused(False)
                                event_int = DemuxEvents.RUNNING
                            Else
                                ' Not yet full: the first page moves IDLE to BUFFERING, otherwise
                                ' BUFFERING or LOW_BUFFER is kept.
                                event_int = CType(IIf(last_event_int = DemuxEvents.IDLE, _
                                    DemuxEvents.BUFFERING, last_event_int), DemuxEvents)
                            End If

                        Case Else '"RUNNING"
                            If Not adapters_buffer_empty() Then
                                Call adapters_playback_paused(False)
                                event_int = DemuxEvents.RUNNING
                            Else
                                ' Some buffer is empty; as the previous state was RUNNING, this
                                ' branch yields LOW_BUFFER.
                                Call adapters_playback_paused(True)

                                If last_event_int = DemuxEvents.IDLE Then
                                    event_int = DemuxEvents.BUFFERING
                                Else
                                    event_int = DemuxEvents.LOW_BUFFER
                                End If
                            End If
                    End Select

                    ' DemuxEvent fires only when the state changes, not once per page.
                    If event_int <> last_event_int Then
                        RaiseEvent DemuxEvent(event_int, "")
                        last_event_int = event_int
                    End If

                    ' The buffering decision above used buffer levels from before this page is
                    ' parsed.
                    page_obj = mTransfer_obj.GetPage()
                    ' Output runs only when the whole page parsed without error; segments already
                    ' queued from a page with a bad entry stay queued and are output after the
                    ' next good page.
                    If deserialize_page(page_obj) Then
                        For i = 0 To MAX_STREAMS - 1
                            If mAdapters_obj(i) IsNot Nothing Then
                                mAdapters_obj(i).Output()
                            End If
                        Next i
                    End If

                Case Else
            End Select
        End If
    End Sub

    Private Sub adapters_playback_paused(ByVal pause_bool As Boolean)
        Dim i As Integer

        For i = 0 To MAX_STREAMS - 1
            If mAdapters_obj(i) IsNot Nothing Then
                mAdapters_obj(i).PlaybackPaused = pause_bool
            End If
        Next i
    End Sub

    ''' <summary>
    ''' True as soon as any existing adapter reports a level of exactly 0; with no adapters it
    ''' returns False.
    ''' </summary>
    Private Function adapters_buffer_empty() As Boolean
        Dim empty_bool As Boolean
        Dim i As Integer

        empty_bool = False

        For i = 0 To MAX_STREAMS - 1
            If mAdapters_obj(i) IsNot Nothing AndAlso _
                    mAdapters_obj(i).PlaybackBufferLevel = 0 Then
                empty_bool = True
                Exit For
            End If
        Next i

        Return empty_bool
    End Function

    ''' <summary>
    ''' True only when every existing adapter reports a level of at least 1; with no adapters it
    ''' returns True.
    ''' </summary>
    Private Function adapters_buffers_full() As Boolean
        Dim full_bool As Boolean
        Dim i As Integer

        full_bool = True

        For i = 0 To MAX_STREAMS - 1
            If mAdapters_obj(i) IsNot Nothing AndAlso _
                    mAdapters_obj(i).PlaybackBufferLevel < 1 Then
                full_bool = False
                Exit For
            End If
        Next i

        Return full_bool
    End Function

    Private Sub clear_error()
        Me.mError_int = 0
        Me.mError_str = ""
    End Sub

    ''' <summary>
    ''' Builds text such as "CDemux.StartDemux: missing streams info" with code -1 when no code is
    ''' passed.
    ''' </summary>
    Private Sub set_error(ByVal origin_str As String, ByVal error_str As String, _
            Optional ByVal error_int As Integer = -1)
        Me.mError_int = error_int
        Me.mError_str = "CDemux" & "." & origin_str & ": " & error_str
    End Sub

    '''<summary>Factory pattern helper method.</summary>
    Private Function new_adapter(ByVal stream_id_int As Integer, _
            ByVal bandwidth_sng As Single, ByVal media_type_str As String) _
            As CDemuxOutput
        Dim adapter_obj As CDemuxOutput

        adapter_obj = Nothing

        ' Clearing here also wipes any error the caller had already set.
        Call clear_error()

        ' An out-of-range id returns Nothing with an error set.
        If stream_id_int >= 0 And stream_id_int < MAX_STREAMS Then
            adapter_obj = New CDemuxOutput(stream_id_int, bandwidth_sng, _
                media_type_str)
        Else
            Call set_error("NewAdapter", "invalid stream id")
        End If

        Return adapter_obj
    End Function

    ''' <summary>
    ''' Copies the page bytes, validates the header and segment lists, then walks each stream's list
    ''' in order. Payloads are cut from one data region that follows all lists, and each segment is
    ''' queued in its adapter. Returns False when GetData yields no bytes, the layout is invalid or
    ''' any entry is rejected; rejected entries are skipped and later ones are still queued.
    ''' </summary>
    Private Function deserialize_page(ByVal page_obj As CStreamPage) As Boolean
        Dim ok_bool As Boolean
        Dim page_byt() As Byte
        Dim segment_struct As Segment
        Dim data_offset_int As Integer, seg_list_offset_int As Integer
        Dim segments_count_int As Integer
        Dim shift_int As Integer
        Dim i As Integer, j As Integer
        Dim seg_ok_bool As Boolean
        Dim streams_count_int As Integer

        ok_bool = True

        ReDim page_byt(page_obj.DataLength() - 1)
        If page_obj.GetData(page_byt) > 0 Then
            ' Validation comes first because every offset helper below reads Int32 counts at
            ' positions taken from the page itself.
            If Not valid_page_layout(page_byt) Then
                Call set_error("deserialize_page", "invalid page layout")
                Return False
            End If

            streams_count_int = get_streams_count(page_byt)
            ' One cursor serves the whole data region: payloads are laid out stream after stream
            ' and segment after segment in list order, so it only moves forward as payloads are
            ' copied.
            data_offset_int = seg_data_offset(page_byt)

            For i = 0 To MAX_STREAMS - 1
                ' Streams the page lists beyond the adapters, and adapter slots beyond the page's
                ' stream count, are skipped.
                If mAdapters_obj(i) IsNot Nothing AndAlso i < streams_count_int Then

                    seg_list_offset_int = seg_list_offset(page_byt, i)
                    segments_count_int = segments_count(page_byt, i)

                    For j = 1 To segments_count_int
                        seg_ok_bool = True

                        segment_struct = New Segment()
                        segment_struct.stream_id_int = i

                        shift_int = sizeof_seg_type
                        ' Each list entry is a type byte followed by an Int32 length read with
                        ' BitConverter, so in the machine's byte order.
                        segment_struct.type_int = CType(page_byt(seg_list_offset_int), _
                            Seg_types)
                        seg_list_offset_int = seg_list_offset_int + shift_int

                        ' A valid type is followed by a 4-byte length. With an invalid type the length
                        ' is skipped too, so the next entry is read in place.
                        If Common.IsValidSegType(segment_struct.type_int) Then

                            shift_int = sizeof_seg_data_length
                            segment_struct.length_int = BitConverter.ToInt32(page_byt, _
                                seg_list_offset_int)
                            seg_list_offset_int = seg_list_offset_int + shift_int

                            ' NULLSEG keeps its length for packet duration but owns no bytes in
                            ' the data region.
                            If segment_struct.type_int <> Seg_types.NULLSEG Then
                                ' A payload is taken only if its length is positive and fits both
                                ' PackedDataLength and the bytes left after the cursor; for
                                ' example, with 40 bytes left a length of 41 is rejected and the
                                ' cursor stays put.
                                If segment_struct.length_int > 0 And _
                                        segment_struct.length_int <= page_obj.PackedDataLength And _
                                        segment_struct.length_int <= page_byt.Length - data_offset_int Then
                                    ReDim segment_struct.data_byt( _
                                        segment_struct.length_int - 1)
                                    Array.Copy(page_byt, data_offset_int, _
                                        segment_struct.data_byt, 0, _
                                        segment_struct.length_int)
                                    data_offset_int = data_offset_int + segment_struct.length_int
                                Else
                                    seg_ok_bool = False
                                End If
                            End If
                        Else
                            seg_list_offset_int = seg_list_offset_int + sizeof_seg_data_length
                            seg_ok_bool = False
                        End If

                        ' Rejected entries are not queued, but the walk continues with the next
                        ' entry.
                        If seg_ok_bool Then
                            mAdapters_obj(segment_struct.stream_id_int).Input(segment_struct)
                        Else
                            Call set_error("deserialize_page", "invalid segment")
                            ok_bool = False
                        End If


                        ' The stopped flag is checked after every segment so that a StopDemux ends
                        ' the walk early, keeping segments already queued.
                        If mStopped_bool Then Exit For
                    Next j

                End If

                If mStopped_bool Then Exit For
            Next i

        Else
            ' No data: the page's own error code and text are copied.
            Call set_error("deserialize_page", page_obj.ErrorStr, _
                page_obj.ErrorCode)
            ok_bool = False
        End If

        Return ok_bool
    End Function

    '
    ' +-------------------------------------------------------------------+
    ' |                           RAW STRUCTURE                           |
    ' +------------------+------------------------------------------------+
    ' |   streams list   |                   data                         |
    ' +------------------+------------------------------------------------+
    '                    ||                                               |
    '                    ||                                               |
    ' +------------------++-----------------------------------------------+
    ' | seg list (#1) 6B || seg list (#2) 3B |         seg data           |
    ' +------------------++------------------+----------------------------+
    '                    ||                  ||                           |
    '                    ||                  ||                           |
    ' +------------------++------------------++---------------------------+
    ' | seg type 1B + seg length 4B + counter ||       seg data           |
    ' +------------------++---------------------------------------------+ |
    '                    ||                                            | |
    '   +----------------++---------------------------------------------+ |
    '   | seg type 1B + seg length 4B + counter ||       seg data       | |
    '   +----------------++---------------------------------------------+ |
    '                    ||                                            | |
    '      +-------------++-------------------------------------------+ | |
    '      | number of segments = 2 (1 start, 1 end)                 | | |
    '      | total data length = length of#1 + length of#2           | | |
    '      +---------------------------------------------------------+ + +
    '
    Private Function get_streams_count(ByVal page_byt() As Byte) As Integer
        Dim offset_int As Integer, streams_int As Integer

        offset_int = 0
        streams_int = BitConverter.ToInt32(page_byt, offset_int)

        Return streams_int

    End Function

    ''' <summary>
    ''' Checks that the stream count, every stream descriptor and every segment list lie inside the
    ''' page, so later ToInt32 reads of counts stay in range; payload sizes are checked per segment
    ''' in deserialize_page. Sums use Long so large counts cannot overflow: two streams with counts
    ''' 3 and 1 need sizeof_streams_count + 2 * sizeof_stream_descriptor + 4 * sizeof_seg_descriptor
    ''' bytes.
    ''' </summary>
    Private Function valid_page_layout(ByVal page_byt() As Byte) As Boolean
        Dim streams_int As Integer, count_int As Integer
        Dim offset_lng As Long
        Dim i As Integer

        If page_byt Is Nothing OrElse page_byt.Length < sizeof_streams_count Then Return False

        streams_int = get_streams_count(page_byt)
        If streams_int < 0 Then Return False

        offset_lng = sizeof_streams_count + CLng(streams_int) * sizeof_stream_descriptor
        ' Descriptors must fit before the loop below reads counts from them.
        If offset_lng > page_byt.Length Then Return False

        For i = 0 To streams_int - 1
            count_int = segments_count(page_byt, i)
            ' A negative count would move later offsets backwards.
            If count_int < 0 Then Return False
            offset_lng = offset_lng + CLng(count_int) * sizeof_seg_descriptor
            If offset_lng > page_byt.Length Then Return False
        Next i

        Return True
    End Function

    Private Function get_sizeof_streams_list(ByVal page_byt() As Byte) _
            As Integer
        ' Integer arithmetic that relies on valid_page_layout having bounded the count.
        Return sizeof_streams_count + get_streams_count(page_byt) * sizeof_stream_descriptor
    End Function

    Private Function segments_count(ByVal page_byt() As Byte, _
            ByVal stream_id_int As Integer) As Integer
        Dim offset_int As Integer, counter_int As Integer

        ' The segment count for a stream is the Int32 at the start of that stream's descriptor.
        offset_int = sizeof_streams_count + stream_id_int * sizeof_stream_descriptor
        counter_int = BitConverter.ToInt32(page_byt, offset_int)

        Return counter_int
    End Function

    '''<summary>Returns the offset (in bytes) from "page_byt(0)" of the<p />
    '''"segment list" data related to the stream identified by "stream_id_int",<p />
    ''' by taking into account the offset of the preceeding stream(s).</summary>
    Private Function seg_list_offset(ByVal page_byt() As Byte, _
            ByVal stream_id_int As Integer) As Integer
        Dim offset_int As Integer
        Dim i As Integer

        ' For stream 2 with counts 3 and 1 before it, the result is the streams list size plus 4 *
        ' sizeof_seg_descriptor.
        offset_int = get_sizeof_streams_list(page_byt)
        For i = 0 To stream_id_int - 1
            offset_int = offset_int + Me.segments_count(page_byt, i) * sizeof_seg_descriptor
        Next i

        Return offset_int
    End Function

    '''<summary>Returns the offset (in bytes) from "page_byt(0)" of the<p />
    '''packed data related to the all the streams.</summary>
    Private Function seg_data_offset(ByVal page_byt() As Byte) As Integer
        Dim offset_int As Integer

        ' Passing the stream count as the id sums the lists of all streams, which lands on the
        ' first byte of packed data.
        offset_int = Me.seg_list_offset(page_byt, Me.get_streams_count(page_byt))

        Return offset_int
    End Function

    ''' <summary>
    ''' Walks the same layout as deserialize_page without copying anything, printing each segment
    ''' type and length with Debug.Print, which only runs in builds with DEBUG defined. Transmission
    ''' time is accumulated in a local at each adapter's bandwidth.
    ''' </summary>
    Private Sub debug_print_data_structure(ByVal page_byt() As Byte)
        Dim segment_struct As Segment
        Dim data_offset_int As Integer, seg_list_offset_int As Integer
        Dim segments_count_int As Integer
        Dim length_int As Integer, shift_int As Integer
        Dim i As Integer, j As Integer
        Dim streams_int As Integer
        Dim cumulative_time_sng As Single, transmission_time_sng As Single

        If Not valid_page_layout(page_byt) Then Exit Sub

        streams_int = Me.get_streams_count(page_byt)

        cumulative_time_sng = 0
        data_offset_int = Me.seg_data_offset(page_byt)

        For i = 0 To streams_int - 1
            segments_count_int = Me.segments_count(page_byt, i)
            seg_list_offset_int = Me.seg_list_offset(page_byt, i)

            For j = 1 To segments_count_int
                segment_struct = New Segment()

                shift_int = sizeof_seg_type
                segment_struct.type_int = CType(page_byt(seg_list_offset_int), _
                    Seg_types)
                seg_list_offset_int = seg_list_offset_int + shift_int
                Debug.Print("seg type: " & [Enum].GetName(GetType(Seg_types), _
                    segment_struct.type_int))

                ' Listed types have their length read and timed; NULLSEG lengths are timed but do
                ' not move the data cursor.
                Select Case segment_struct.type_int
                    Case Seg_types.FIRSTDATASEG, _
                        Seg_types.LASTDATASEG, Seg_types.SINGLEDATASEG, _
                        Seg_types.MIDDLESEG, Seg_types.NULLSEG

                        shift_int = sizeof_seg_data_length
                        segment_struct.length_int = BitConverter.ToInt32(page_byt, _
                            seg_list_offset_int)
                        seg_list_offset_int = seg_list_offset_int + shift_int
                        Debug.Print("seg len: " & CStr(segment_struct.length_int))

                        transmission_time_sng = Common.Transmission_seconds( _
                            segment_struct.length_int, _
                            Me.mAdapters_obj(i).Bandwidth)
                        cumulative_time_sng = cumulative_time_sng + transmission_time_sng

                        If segment_struct.type_int <> Seg_types.NULLSEG Then
                            If segment_struct.length_int > 0 Then
                                data_offset_int = data_offset_int + segment_struct.length_int
                            End If
                        End If

                    Case Else

                End Select
            Next j
        Next i

    End Sub
End Class
