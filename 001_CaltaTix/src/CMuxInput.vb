''' <summary>
''' Buffers the packets of one stream and hands them out as segments that fit whatever space the
''' multiplexer still has in its page. Input adds packets to a queue under a lock on that queue, so
''' producers on other threads can feed it while Output reads. Output takes one packet at a time and
''' either emits it whole when it fits or splits it across calls into first, middle and last
''' segments. Progress through the current packet is kept in Static locals, which persist per
''' instance between Output calls. The stream description fields are settable, so the multiplexer
''' can publish them when muxing starts.
''' </summary>
Friend Class CMuxInput
    Public Enum Packet_types As Integer
        NULL_PACKET = 1
        DATA_PACKET = 2
    End Enum

    Public Structure Packet
        Dim type_int As Packet_types
        Dim length_int As Integer
        Dim data_byt() As Byte
    End Structure

    ''' <summary>
    ''' A slice of a packet given by offset and length into packet_struct.data_byt; null segments
    ''' carry only a length and no data.
    ''' </summary>
    Public Structure Segment
        Dim type_int As Common.Seg_types
        Dim packet_struct As Packet
        Dim offset_int As Integer
        Dim length_int As Integer
    End Structure

    Private mPackets_obj As Queue
    Private mInfo_struct As New CStreamIndex.StreamInfo

    Public Shared Trace_obj As New TraceSwitch("CMuxInput", "CMuxInput")

    Public Sub New(ByVal stream_id_int As Integer, _
                   ByVal bandwidth_sng As Single, _
                   ByVal media_type_str As String)
        With mInfo_struct
            .id_int = stream_id_int
            .media_type_str = media_type_str
            .bandwidth_sng = bandwidth_sng
        End With
        mPackets_obj = New Queue
    End Sub

    Public ReadOnly Property Bandwidth() As Single
        Get
            Return mInfo_struct.bandwidth_sng
        End Get
    End Property

    Public ReadOnly Property MediaType() As String
        Get
            Return mInfo_struct.media_type_str
        End Get
    End Property

    Public ReadOnly Property QueueCount() As Integer
        Get
            Return mPackets_obj.Count
        End Get
    End Property

    ''' <summary>
    ''' Minimum backlog before the stream counts as ready: 8 packets for JPG media, 10 for Vorbis
    ''' and 1 otherwise. The multiplexer holds off building pages until every adapter reaches its
    ''' own threshold.
    ''' </summary>
    Public ReadOnly Property Ready() As Boolean
        Get
            Dim min_count_int As Integer
            Select Case mInfo_struct.media_type_str
                Case JPG_MEDIA_TYPE
                    min_count_int = 8
                Case VORBIS_MEDIA_TYPE
                    min_count_int = 10
                Case Else
                    min_count_int = 1
            End Select
            Return (mPackets_obj.Count >= min_count_int)
        End Get
    End Property

    Public Property Quality() As Single
        Get
            Return mInfo_struct.quality_sng
        End Get
        Set(ByVal Value As Single)
            mInfo_struct.quality_sng = Value
        End Set
    End Property

    Public Property Width() As Integer
        Get
            Return mInfo_struct.width_int
        End Get
        Set(ByVal Value As Integer)
            mInfo_struct.width_int = Value
        End Set
    End Property

    Public Property Height() As Integer
        Get
            Return mInfo_struct.height_int
        End Get
        Set(ByVal Value As Integer)
            mInfo_struct.height_int = Value
        End Set
    End Property

    Public Property SamplingRate() As Integer
        Get
            Return mInfo_struct.sampling_rate_int
        End Get
        Set(ByVal Value As Integer)
            mInfo_struct.sampling_rate_int = Value
        End Set
    End Property

    Public Property Bitrate() As Integer
        Get
            Return mInfo_struct.bitrate_int
        End Get
        Set(ByVal Value As Integer)
            mInfo_struct.bitrate_int = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts only null or data packets with a positive length; anything else returns False
    ''' without being queued.
    ''' </summary>
    Public Function Input(ByVal packet_struct As Packet) As Boolean
        Dim ok_bool As Boolean = False
        If packet_struct.type_int = Packet_types.NULL_PACKET OrElse _
           packet_struct.type_int = Packet_types.DATA_PACKET Then
            If packet_struct.length_int > 0 Then
                SyncLock (mPackets_obj)
                    mPackets_obj.Enqueue(packet_struct)
                End SyncLock
                ok_bool = True
            End If
        End If
        Return ok_bool
    End Function

    ''' <summary>
    ''' out_end_bool is set only when no packet is in hand and the queue is empty; the null segment
    ''' returned then just fills the period, and callers may discard it.
    ''' </summary>
    Public Function Output(ByVal max_datasize_int As Integer, _
                           ByVal period_int As Integer, _
                           ByRef out_end_bool As Boolean) As Segment
        ' Static locals in an instance method belong to that instance, so each adapter keeps its
        ' own current packet across calls.
        Static mCurrentPacket_struct As Packet
        Static mReadPos_int As Integer
        ' True while a packet is only partly emitted; the next call continues that packet instead
        ' of dequeuing a new one.
        Static mLocked_bool As Boolean
        Dim output_struct As New Segment()
        Dim remaining_int As Integer
        out_end_bool = False
        '' lock on first packet
        If Not mLocked_bool Then
            If mPackets_obj.Count > 0 Then
                SyncLock (mPackets_obj)
                    mCurrentPacket_struct = CType(mPackets_obj.Dequeue(), Packet)
                End SyncLock
                mReadPos_int = 0
                mLocked_bool = True
            Else
                '' null packet
                output_struct.type_int = Common.Seg_types.NULLSEG
                ' The length is the number of bytes the stream's bandwidth would move in
                ' period_int milliseconds, capped to the space offered.
                output_struct.length_int = Common.BytesTransfered_milliseconds(period_int, _
                                                                               mInfo_struct.bandwidth_sng)
                If output_struct.length_int > max_datasize_int Then
                    output_struct.length_int = max_datasize_int
                End If
                output_struct.offset_int = 0
                out_end_bool = True
            End If
        End If
        '' acquire data from packet
        If mLocked_bool Then '' (might not be locked on after previous section...)
            Select Case mCurrentPacket_struct.type_int
                Case Packet_types.DATA_PACKET
                    ' Example: a 2500-byte packet offered 1000 bytes per call yields FIRSTDATASEG
                    ' at offset 0 with length 1000, then MIDDLESEG at 1000 with length 1000, then
                    ' LASTDATASEG at 2000 with length 500, which unlocks.
                    If mReadPos_int = 0 Then
                        If mCurrentPacket_struct.length_int <= max_datasize_int Then
                            output_struct.type_int = Common.Seg_types.SINGLEDATASEG
                            output_struct.length_int = mCurrentPacket_struct.length_int
                            mLocked_bool = False
                        Else
                            output_struct.type_int = Common.Seg_types.FIRSTDATASEG
                            output_struct.length_int = max_datasize_int
                        End If
                    Else
                        remaining_int = mCurrentPacket_struct.length_int - mReadPos_int
                        If remaining_int <= max_datasize_int Then
                            output_struct.type_int = Common.Seg_types.LASTDATASEG
                            output_struct.length_int = remaining_int
                            mLocked_bool = False
                        Else
                            output_struct.type_int = Common.Seg_types.MIDDLESEG
                            output_struct.length_int = max_datasize_int
                        End If
                    End If
                    output_struct.offset_int = mReadPos_int
                    ' The segment keeps the packet, so the multiplexer can later copy bytes from
                    ' its data array starting at offset_int.
                    output_struct.packet_struct = mCurrentPacket_struct
                    mReadPos_int += output_struct.length_int
                Case Packet_types.NULL_PACKET
                    output_struct.type_int = Common.Seg_types.NULLSEG
                    ' A null packet is consumed by shrinking the length of the local copy. A
                    ' 300-byte null packet offered 100 per call gives three null segments and
                    ' unlocks on the third, when the remaining length equals the offer.
                    If max_datasize_int < mCurrentPacket_struct.length_int Then
                        output_struct.length_int = max_datasize_int
                        mCurrentPacket_struct.length_int -= max_datasize_int
                    Else '' =
                        output_struct.length_int = mCurrentPacket_struct.length_int
                        mCurrentPacket_struct.length_int = 0
                        mLocked_bool = False
                    End If
                    output_struct.offset_int = 0
            End Select
        End If
        Return output_struct
    End Function
End Class
