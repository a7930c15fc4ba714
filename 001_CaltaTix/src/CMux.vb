''' <summary>
''' Multiplexes up to MAX_STREAMS input adapters into fixed-size pages that are queued on a CUpload
''' transfer. NewAdapter registers the adapters. StartMux then splits the transfer's DataSize among
''' the streams in proportion to their bandwidth, publishes the stream descriptions to the transfer
''' and opens an empty page. Each Acquire call waits until every adapter is Ready, then pulls
''' segments from each adapter until some stream's share is used up, serializes the page, queues it
''' and starts a fresh page. StopMux makes later Acquire calls do nothing until StartMux runs again.
''' Failures are kept in ErrorCode and ErrorStr until the next NewAdapter, StartMux or Acquire call
''' clears them.
''' </summary>
Friend Class CMux
    Private Enum DATA_STATE As Integer
        PACKED = 0
        UNPACKED = 1
    End Enum

    ''' <summary>
    ''' Error code of the last failing call; 0 means no error, and set_error uses -1 unless a
    ''' caller's code is passed on.
    ''' </summary>
    Private mError_int As Integer
    Private mError_str As String
    ''' <summary>
    ''' Sum of all adapter bandwidths, computed in StartMux; it is the divisor for each stream's
    ''' share of a page.
    ''' </summary>
    Private mTotalBandwidth_sng As Single
    Private mTransfer_obj As CUpload
    ''' <summary>
    ''' Set by StopMux and cleared by StartMux; while it is set, Acquire neither pulls segments nor
    ''' queues pages.
    ''' </summary>
    Private mQuitting_bool As Boolean
    ''' <summary>
    ''' Indexed by stream id; a Nothing slot means the stream is unused, and every per-stream loop
    ''' skips it.
    ''' </summary>
    Private mAdapters_obj(MAX_STREAMS - 1) As CMuxInput
    ''' <summary>
    ''' Per-stream byte budget for one page, fixed in StartMux from the bandwidth proportion; unused
    ''' slots hold 0.
    ''' </summary>
    Private mStreamMaxDataSize_int(MAX_STREAMS - 1) As Integer
    ''' <summary>
    ''' Bytes charged to each stream in the current page, including null segment lengths that add no
    ''' bytes to the page buffer; new_page resets them.
    ''' </summary>
    Private mStreamUsedDataSize_int(MAX_STREAMS - 1) As Integer
    ''' <summary>
    ''' Segments gathered for the current page, per stream in arrival order; new_page replaces each
    ''' list, so segments never carry over to the next page.
    ''' </summary>
    Private mInputSegments_obj(MAX_STREAMS - 1) As Collection
    ''' <summary>
    ''' True from StartMux until every adapter reports Ready at once, so no page is built before all
    ''' inputs have buffered enough packets.
    ''' </summary>
    Private mLoadingAdapters_bool As Boolean

    Public Shared Trace_obj As New TraceSwitch("CMux", "CMux")

    Public Sub New(ByVal transfer_obj As CUpload)
        mTransfer_obj = transfer_obj
        Dim i_int As Integer
        For i_int = 0 To MAX_STREAMS - 1
            mAdapters_obj(i_int) = Nothing
            mInputSegments_obj(i_int) = Nothing
        Next
        mQuitting_bool = False
    End Sub


    Public ReadOnly Property ErrorCode() As Integer
        Get
            Return mError_int
        End Get
    End Property

    Public ReadOnly Property ErrorStr() As String
        Get
            ' Returns empty text while the code is 0, so a leftover message never shows after a
            ' successful call.
            Return IIf(mError_int <> 0, mError_str, "")
        End Get
    End Property

    ''' <summary>
    ''' Reads the slot directly without range checks, so an id outside 0 to MAX_STREAMS - 1 throws
    ''' an index exception instead of setting an error; an unused id yields Nothing.
    ''' </summary>
    Default Public ReadOnly Property Adapter(ByVal stream_id_int As Integer) _
            As CMuxInput
        Get
            Return mAdapters_obj(stream_id_int)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing and sets an error for an id out of range, an id already in use, or a
    ''' bandwidth not above 0. Adapters belong before StartMux, because shares and segment lists are
    ''' only set up there.
    ''' </summary>
    Public Function NewAdapter(ByVal stream_id_int As Integer, _
                               ByVal bandwidth_sng As Single, _
                               ByVal media_type_str As String) As CMuxInput
        Dim adapter_obj As CMuxInput = Nothing
        clear_error()
        If stream_id_int >= 0 And stream_id_int < MAX_STREAMS Then
            If mAdapters_obj(stream_id_int) Is Nothing Then
                If bandwidth_sng > 0 Then
                    adapter_obj = New CMuxInput(stream_id_int, _
                                                bandwidth_sng, _
                                                media_type_str)
                    mAdapters_obj(stream_id_int) = adapter_obj
                Else
                    set_error("NewAdapter", "invalid bandwidth")
                End If
            Else
                set_error("NewAdapter", "stream id in use")
            End If
        Else
            set_error("NewAdapter", "invalid stream id")
        End If
        Return adapter_obj
    End Function

    Public Function StartMux() As Boolean
        Dim i_int As Integer
        Dim ok_bool As Boolean = False
        clear_error()
        ' Resetting the flag here lets StartMux after StopMux resume acquisition.
        mQuitting_bool = False '' added 20030616
        ' Acquire will hold off building pages until every adapter is Ready again.
        mLoadingAdapters_bool = True
        mTotalBandwidth_sng = 0
        For i_int = 0 To MAX_STREAMS - 1
            If mAdapters_obj(i_int) IsNot Nothing Then
                mTotalBandwidth_sng += mAdapters_obj(i_int).Bandwidth
            End If
        Next
        ' With no adapters the total stays 0, so failing here also avoids a division by zero in
        ' the share calculation.
        If mTotalBandwidth_sng > 0 Then
            For i_int = 0 To MAX_STREAMS - 1
                If mAdapters_obj(i_int) IsNot Nothing Then
                    ' Example: DataSize 10000 and bandwidths 3 and 1 give a total of 4 and shares
                    ' Int(10000*3/4)=7500 and Int(10000*1/4)=2500; Int truncates, so the shares
                    ' can sum slightly below DataSize.
                    mStreamMaxDataSize_int(i_int) = Int(mTransfer_obj.DataSize * _
                      mAdapters_obj(i_int).Bandwidth / mTotalBandwidth_sng)
                Else
                    mStreamMaxDataSize_int(i_int) = 0
                End If
            Next
            ok_bool = True
        Else
            set_error("StartMux", "bandwidth not set")
        End If
        If ok_bool Then
            ' Only streams with adapters are listed, in ascending id order, which is the same
            ' order used when each page is serialized.
            Dim streams_coll As New Collection
            For i_int = 0 To MAX_STREAMS - 1
                If mAdapters_obj(i_int) IsNot Nothing Then
                    Dim stream_info_struct As New CStreamIndex.StreamInfo()
                    With stream_info_struct
                        .id_int = i_int
                        .media_type_str = mAdapters_obj(i_int).MediaType
                        .bandwidth_sng = mAdapters_obj(i_int).Bandwidth
                        .quality_sng = mAdapters_obj(i_int).Quality
                        .width_int = mAdapters_obj(i_int).Width
                        .height_int = mAdapters_obj(i_int).Height
                        .sampling_rate_int = mAdapters_obj(i_int).SamplingRate
                        .bitrate_int = mAdapters_obj(i_int).Bitrate
                    End With
                    streams_coll.Add(stream_info_struct)
                End If
            Next
            mTransfer_obj.Streams = streams_coll
        End If
        ' Runs even when StartMux fails, so every registered adapter has a segment list either
        ' way.
        new_page()
        Return ok_bool
    End Function

    ''' <summary>
    ''' Does not flush or discard the open page; its segments stay until StartMux calls new_page.
    ''' </summary>
    Public Function StopMux() As Boolean
        StopMux = True
        mQuitting_bool = True
        mLoadingAdapters_bool = False
    End Function

    ''' <summary>
    ''' period_int is passed to each adapter's Output and sizes the null segment of an adapter with
    ''' no packet waiting. Returns False only when queuing a page fails; when stopped or still
    ''' loading, it returns True and does nothing.
    ''' </summary>
    Public Function Acquire(ByVal period_int As Integer) As Boolean
        Dim i_int As Integer
        Dim ok_bool As Boolean = True
        clear_error()
        If Not mQuitting_bool Then
            Dim page_segs_end_bool As Boolean = False
            If mLoadingAdapters_bool Then
                Dim adapters_ready_bool As Boolean = True
                For i_int = 0 To MAX_STREAMS - 1
                    If mAdapters_obj(i_int) IsNot Nothing Then
                        ' All adapters must be Ready in the same call; after that, loading stays
                        ' off until StartMux sets it again.
                        adapters_ready_bool = adapters_ready_bool And _
                          mAdapters_obj(i_int).Ready
                    End If
                Next
                If adapters_ready_bool Then
                    mLoadingAdapters_bool = False
                End If
            End If
            If Not mLoadingAdapters_bool Then
                For i_int = 0 To MAX_STREAMS - 1
                    Dim datasize_int As Integer
                    Dim adapter_end_bool As Boolean = False
                    datasize_int = remaining_datasize(i_int)
                    ' Each segment also costs one descriptor in the segment lists, so a segment is
                    ' requested only while more than a descriptor's worth of space remains, and
                    ' the size offered excludes that descriptor.
                    If datasize_int > sizeof_seg_descriptor Then
                        Do
                            Dim segment_struct As CMuxInput.Segment _
                              = mAdapters_obj(i_int).Output(datasize_int - sizeof_seg_descriptor, _
                                                            period_int, _
                                                            adapter_end_bool)
                            ' Output signals the end only when the adapter had no packet to give;
                            ' the null segment it returned is dropped, and this stream adds
                            ' nothing more on this call.
                            If adapter_end_bool Then Exit Do
                            acquire_segment(i_int, segment_struct)
                            ' Recomputed after every segment, because adding one grows both this
                            ' stream's used size and the segment-list size shared by all streams.
                            datasize_int = remaining_datasize(i_int)
                        Loop While datasize_int > sizeof_seg_descriptor
                    End If
                    ' One stream reaching its share is enough to close the page. A stream with no
                    ' adapter reports 0 here and has no share, so it does not count.
                    If mAdapters_obj(i_int) IsNot Nothing Then page_segs_end_bool = page_segs_end_bool Or (datasize_int <= sizeof_seg_descriptor)
                Next
                If page_segs_end_bool And Not mQuitting_bool Then
                    ' When the transfer queue is over its limit, the full page stays open and a
                    ' later Acquire call retries queuing it.
                    If mTransfer_obj.QueueCount <= CUpload.MAX_QUEUED_PAGES Then
                        Dim page_struct As CStreamPage = serialize_page()
                        ok_bool = mTransfer_obj.Queue(page_struct)
                        ' On failure the transfer's own message and error code are passed through.
                        If Not ok_bool Then
                            set_error("Acquire", _
                                      mTransfer_obj.ErrorStr, _
                                      mTransfer_obj.ErrorCode)
                        End If
                        ' The page is replaced after every queue attempt, successful or not, so a
                        ' page that failed to queue is dropped.
                        new_page()
                    End If
                End If
            End If
        End If
        Return ok_bool
    End Function

    Private Sub clear_error()
        mError_int = 0
        mError_str = ""
    End Sub

    ''' <summary>
    ''' The code defaults to -1, so every reported failure has a nonzero code that ErrorStr will
    ''' expose.
    ''' </summary>
    Private Sub set_error(ByVal origin_str As String, _
                          ByVal error_str As String, _
                          Optional ByVal error_int As Integer = -1)
        mError_int = error_int
        mError_str = "CMux." & origin_str & ": " & error_str
    End Sub

    ''' <summary>
    ''' Creates segment lists only for streams with an adapter; every sizing and serializing loop
    ''' touches only those streams, so unused slots may stay Nothing.
    ''' </summary>
    Private Sub new_page()
        Dim i_int As Integer
        For i_int = 0 To MAX_STREAMS - 1
            mStreamUsedDataSize_int(i_int) = 0
            If mAdapters_obj(i_int) IsNot Nothing Then
                mInputSegments_obj(i_int) = New Collection
            End If
        Next
    End Sub

    Private ReadOnly Property streams_count() As Integer
        Get
            Dim count_int As Integer = 0
            Dim i_int As Integer
            For i_int = 0 To MAX_STREAMS - 1
                If mAdapters_obj(i_int) IsNot Nothing Then
                    count_int += 1
                End If
            Next
            Return count_int
        End Get
    End Property

    ''' <summary>
    ''' Size of the page header: the stream count plus one descriptor per active stream, which
    ''' matches the fields serialize_streams_list writes.
    ''' </summary>
    Private ReadOnly Property sizeof_streams_list() As Integer
        Get
            '' stream count field + stream entries
            Return sizeof_streams_count + streams_count * sizeof_stream_descriptor
        End Get
    End Property

    ''' <summary>
    ''' Total descriptor size over every active stream; because it sums all streams, a segment added
    ''' on one stream reduces every other stream's remaining space too.
    ''' </summary>
    Private ReadOnly Property sizeof_seg_lists_list() As Integer
        Get
            Dim size_int As Integer = 0
            Dim stream_int As Integer
            '' segment lists
            For stream_int = 0 To MAX_STREAMS - 1
                If mAdapters_obj(stream_int) IsNot Nothing Then
                    size_int += sizeof_seg_list(stream_int)
                End If
            Next
            Return size_int
        End Get
    End Property

    Private ReadOnly Property sizeof_seg_list( _
            ByVal stream_id_int As Integer) As Integer
        Get
          Return mInputSegments_obj(stream_id_int).Count * sizeof_seg_descriptor
        End Get
    End Property

    ''' <summary>
    ''' PACKED counts only bytes actually copied into the page and skips null segments; UNPACKED
    ''' also counts null lengths. Example: a 400-byte data segment plus a 100-byte null segment give
    ''' 400 packed and 500 unpacked.
    ''' </summary>
    Private ReadOnly Property sizeof_seg_data(ByVal state_int As DATA_STATE) As Integer
        Get
          Dim size_int As Integer = 0
          Dim stream_int As Integer
          For stream_int = 0 To MAX_STREAMS - 1
              If mAdapters_obj(stream_int) IsNot Nothing Then
                  size_int += sizeof_stream_seg_data(stream_int, _
                                                     state_int)
              End If
          Next
          Return size_int
        End Get
    End Property

    Private ReadOnly Property sizeof_stream_seg_data(ByVal stream_id_int As Integer, _
                                                     ByVal state_int As DATA_STATE) As Integer
        Get
            Dim size_int As Integer = 0
            For Each segment_struct As CMuxInput.Segment In _
                    mInputSegments_obj(stream_id_int)
                If state_int = DATA_STATE.PACKED Then
                    size_int += IIf(segment_struct.type_int = Common.Seg_types.NULLSEG, _
                      0, segment_struct.length_int)
                Else
                    size_int += segment_struct.length_int
                End If
            Next
            Return size_int
        End Get
    End Property

    ''' <summary>
    ''' Space left for one stream: its share, minus the whole page header, minus all segment
    ''' descriptors so far, minus its own used bytes. Example: share 2500, header 12, descriptors 48
    ''' and used 2000 leave 440. The result may go negative, which Acquire treats as full. Unused
    ''' streams report 0.
    ''' </summary>
    Private Function remaining_datasize(ByVal stream_id_int As Integer) As Integer
        Dim datasize_int As Integer
        If mAdapters_obj(stream_id_int) IsNot Nothing Then
            datasize_int = mStreamMaxDataSize_int(stream_id_int) - _
                           sizeof_streams_list - _
                           sizeof_seg_lists_list - _
                           mStreamUsedDataSize_int(stream_id_int)
        Else
            datasize_int = 0
        End If
        Return datasize_int
    End Function

    ''' <summary>
    ''' Always returns True; the segment's full length, null or not, is charged against the stream's
    ''' share.
    ''' </summary>
    Private Function acquire_segment(ByVal stream_id_int As Integer, _
                                     ByVal segment_struct As CMuxInput.Segment) As Boolean
        Dim ok_bool As Boolean = True
        clear_error()
        mInputSegments_obj(stream_id_int).Add(segment_struct)
        mStreamUsedDataSize_int(stream_id_int) += segment_struct.length_int
        Return ok_bool
    End Function

    ''' <summary>
    ''' The buffer is sized to the packed total, so null segments take no bytes; the unpacked total
    ''' is passed to CStreamPage alongside it. Layout: header, then all segment descriptors, then
    ''' segment data, each part in ascending stream id order.
    ''' </summary>
    Private Function serialize_page() As CStreamPage
        Dim output_byt As Byte()
        Dim offset_int As Integer
        Dim datasize_int As Integer = sizeof_streams_list + _
                                      sizeof_seg_lists_list + _
                                      sizeof_seg_data(DATA_STATE.PACKED)
        Dim page_struct As CStreamPage
        Dim maxdatasize_int As Integer = sizeof_streams_list + _
                                         sizeof_seg_lists_list + _
                                         sizeof_seg_data(DATA_STATE.UNPACKED)
        ReDim output_byt(datasize_int - 1)
        offset_int = serialize_streams_list(output_byt)
        offset_int = serialize_seg_lists_list(output_byt, offset_int)
        offset_int = serialize_seg_data(output_byt, offset_int)
        page_struct = New CStreamPage(output_byt, datasize_int, maxdatasize_int)
        Return page_struct
    End Function

    ''' <summary>
    ''' Writes the stream count, then one segment count per active stream, each from the leading
    ''' bytes of BitConverter's machine-order output; returns the offset just past the header.
    ''' </summary>
    Private Function serialize_streams_list(ByVal out_data_byt() As Byte) _
            As Integer
        Dim offset_int As Integer = 0
        Dim datasize_int As Integer
        Dim stream_int As Integer

        datasize_int = sizeof_streams_count
        Array.Copy(BitConverter.GetBytes(streams_count), _
                   0, _
                   out_data_byt, _
                   offset_int, _
                   datasize_int)
        offset_int += datasize_int
        For stream_int = 0 To MAX_STREAMS - 1
            If mAdapters_obj(stream_int) IsNot Nothing Then
                Dim listlength_int As Integer = mInputSegments_obj(stream_int).Count
                datasize_int = sizeof_segments_count
                Array.Copy(BitConverter.GetBytes(listlength_int), _
                           0, _
                           out_data_byt, _
                           offset_int, _
                           datasize_int)
                offset_int += datasize_int
            End If
        Next
        Return offset_int
    End Function

    ''' <summary>
    ''' For each segment writes its type, widened to Short and cut to sizeof_seg_type bytes, then
    ''' its length. Null segments get descriptors too, so a reader can account for their length
    ''' although no data follows.
    ''' </summary>
    Private Function serialize_seg_lists_list(ByVal out_data_byt() As Byte, _
                                              ByVal offset_int As Integer) As Integer
        Dim stream_int As Integer = 0
        Dim datasize_int As Integer
        Dim segment_struct As CMuxInput.Segment
        Dim seglength_int As Integer
        Dim segtype_byt As Byte
        For stream_int = 0 To MAX_STREAMS - 1
            If mAdapters_obj(stream_int) IsNot Nothing Then
                For Each segment_struct In mInputSegments_obj(stream_int)
                    ' CByte throws an OverflowException for a type value above 255.
                    segtype_byt = CByte(segment_struct.type_int)
                    datasize_int = sizeof_seg_type
                    Array.Copy(BitConverter.GetBytes(CShort(segtype_byt)), _
                               0, _
                               out_data_byt, _
                               offset_int, _
                               datasize_int)
                    offset_int += datasize_int
                    seglength_int = segment_struct.length_int
                    datasize_int = sizeof_seg_data_length
                    Array.Copy(BitConverter.GetBytes(seglength_int), _
                               0, _
                               out_data_byt, _
                               offset_int, _
                               datasize_int)
                    offset_int += datasize_int
                Next
            End If
        Next
        Return offset_int
    End Function

    ''' <summary>
    ''' Copies each non-null segment's bytes from its source packet at the segment's offset; null
    ''' segments contribute nothing, matching the packed size used to allocate the buffer.
    ''' </summary>
    Private Function serialize_seg_data(ByVal out_data_byt() As Byte, _
                                        ByVal offset_int As Integer) As Integer
        Dim stream_int As Integer = 0
        Dim segment_struct As CMuxInput.Segment
        For stream_int = 0 To MAX_STREAMS - 1
            If mAdapters_obj(stream_int) IsNot Nothing Then
                For Each segment_struct In mInputSegments_obj(stream_int)
                    If segment_struct.type_int <> Common.Seg_types.NULLSEG Then
                        Array.Copy(segment_struct.packet_struct.data_byt, _
                                   segment_struct.offset_int, _
                                   out_data_byt, _
                                   offset_int, _
                                   segment_struct.length_int)
                        offset_int += segment_struct.length_int
                    End If
                Next
            End If
        Next
        Return offset_int
    End Function
End Class
